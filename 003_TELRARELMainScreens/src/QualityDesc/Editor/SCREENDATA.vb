' Keeps the cache items behind the quality description editor and its two combo box lists in
' module-wide properties shared by all callers, and checks them through IsValid. The main item
' must exist. The combo items are checked only when set, and the first missing or expired item
' found is cleared and reported as False.
Imports TELRAREL.Common.BO
Imports TELRAREL.Common.DAL

Namespace QualityDesc.Editor
	Module SCREENDATA

#Region "Properties"

    Public Property CacheItem As Framework.CacheItem
    Public Property JobTitleGroupIDComboBox_CACHEITEM As Framework.CacheItem
    Public Property TeamRoleIDComboBox_CACHEITEM As Framework.CacheItem


#End Region 'Properties

#Region "Functions"

    Public Function IsValid() As Boolean
        'return false if any of the associated cache items do not exist
        If CacheItem Is Nothing Then Return False
        ' Or evaluates both sides. An expiry equal to the current time already counts as expired,
        ' so an expiry of 10:00:00 checked at 10:00:00 fails.
        If Not Common.Helpers.RENNONOR.DataLayer.QualityDesc.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' AndAlso keeps the lookups off a Nothing item, which therefore passes unchecked.
        If (Not JobTitleGroupIDComboBox_CACHEITEM Is Nothing) AndAlso (Not Common.Helpers.RENNONOR.DataLayer.JobTitleGroup.CacheExists(JobTitleGroupIDComboBox_CACHEITEM.CacheItemID) Or JobTitleGroupIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            JobTitleGroupIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        If (Not TeamRoleIDComboBox_CACHEITEM Is Nothing) AndAlso (Not Common.Helpers.RENNONOR.DataLayer.TeamRole.CacheExists(TeamRoleIDComboBox_CACHEITEM.CacheItemID) Or TeamRoleIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
            TeamRoleIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        'return true otherwise
        Return True
    End Function

#End Region 'Functions

    End Module
End Namespace
