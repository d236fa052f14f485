' Keeps module-wide cache entries, one for the screen's main data and one for each combo box list.
' IsValid checks each entry against the data layer and its expiry time, and it clears any entry
' that has gone stale.
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_LastTaxFileYear.Editor
Module SCREENDATA

    Public Property CacheItem As CacheItem


    Public Property LastTaxFileYearTypeIDComboBox_CACHEITEM As CacheItem

    Public Property TaxFileByIDComboBox_CACHEITEM As CacheItem

#Disable Warning BC42353
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        ' The main entry is required. The combo entries may be Nothing and still pass. An entry is
        ' stale if the data layer no longer reports its ID or its expiry is at or before now, so
        ' an expiry exactly equal to now fails.
        If Not RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' The checks return at the first failure, so any later entries are left uncleared until
        ' the next call.
        If LastTaxFileYearTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.LastTaxFileYearType.CacheExists(LastTaxFileYearTypeIDComboBox_CACHEITEM.CacheItemID) OrElse LastTaxFileYearTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            LastTaxFileYearTypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        If TaxFileByIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.TaxFileBy.CacheExists(TaxFileByIDComboBox_CACHEITEM.CacheItemID) OrElse TaxFileByIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            TaxFileByIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        Return True

    End Function
#Enable Warning BC42353

End Module
End Namespace
