' Holds module-level cache handles for the editor's main data and its country and taxpayer/spouse
' combo lists, and checks whether they are still usable. Because this is a Module, every editor
' instance in the process shares these handles. IsValid sets the first stale handle it finds to
' Nothing and returns False. IsSecurityAccessDenied asks the current user's security context about
' a group.
Option Strict On

Imports TELRAREL.Common
Imports RENNONOR = TELRAREL.Common.Helpers.RENNONOR
Imports ControlCacheItem = TELRAREL.Common.DAL.Framework.CacheItem


Namespace TaxHomeHistory.Editor

Module SCREENDATA

    Public Property CacheItem As ControlCacheItem
    Public Property CountryIDComboBox_CACHEITEM As ControlCacheItem
    Public Property TSJTypeIDComboBox_CACHEITEM As ControlCacheItem

    ''' <summary>
    ''' The main CacheItem must exist. A combo handle that is Nothing passes its check. Checks stop
    ''' at the first failure, so later handles are not cleared in that call.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        ' Compare returns 0 when the expiry equals Date.Now, so an item expiring at this very
        ' moment counts as expired. The non-short-circuit Or evaluates both sides.
        If RENNONOR.DataLayer.TaxHomeHistory.CacheExists(CacheItem.CacheItemID) = False Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
            CacheItem = Nothing
            Return False
        End If

        If CountryIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.Country.CacheExists(CountryIDComboBox_CACHEITEM.CacheItemID) = False Or Date.Compare(CountryIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
            CountryIDComboBox_CACHEITEM = Nothing
            Return False
        End If


        If TSJTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) = False Or Date.Compare(TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
            TSJTypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' True when the signed-in user's permission for the security group is Access Denied.
    ''' </summary>
    Public Function IsSecurityAccessDenied(securityGroupName As String) As Boolean
        Return WFSV.CurrentUser.SecurityContext.GetPermissionType(securityGroupName, False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied
    End Function

End Module

End Namespace
