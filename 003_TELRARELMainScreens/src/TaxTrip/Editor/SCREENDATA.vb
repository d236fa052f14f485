' Keeps the editor's cached screen data and its combo box list in one place, and checks that both
' are still valid before they are reused.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Namespace TaxTrip.Editor
Module SCREENDATA
    Public Property CacheItem As CacheItem
    Public Property TSJTypeIDComboBox_CACHEITEM As CacheItem
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If

        If Not RENNONOR.DataLayer.TaxTrip.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' The combo box cache is optional: when it is Nothing it is skipped, but a missing or
        ' expired one is cleared and fails the check.
        If TSJTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) Or TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            TSJTypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        Return True
    End Function


End Module
End Namespace
