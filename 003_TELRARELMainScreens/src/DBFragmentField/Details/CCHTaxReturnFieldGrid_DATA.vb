' Keeps module-wide cache entries for a grid, one required and two optional. IsValid checks them
' in order and stops at the first one that is gone from its cache or has expired, clearing that
' entry to Nothing.
Namespace DBFragmentField.Details
Friend Module CCHTaxReturnFieldGrid_DATA

    Public Property CacheItem As Common.DAL.Framework.CacheItem

    Public Property FragmentID_CACHEITEM As Common.DAL.Framework.CacheItem

    Public Property TaxReturnWorksheetSectionID_CACHEITEM As Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        ' An expiry equal to Date.Now already counts as stale, and Or evaluates both operands, so
        ' CacheExists runs even for an expired item.
        If Not Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnField.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' An absent optional item passes; once cleared here, later calls skip this check.
        If FragmentID_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.RENNONOR.DataLayer.Fragment.CacheExists(FragmentID_CACHEITEM.CacheItemID) Or FragmentID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            FragmentID_CACHEITEM = Nothing
            Return False
        End If

        If TaxReturnWorksheetSectionID_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnWorksheetSection.CacheExists(TaxReturnWorksheetSectionID_CACHEITEM.CacheItemID) Or TaxReturnWorksheetSectionID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            TaxReturnWorksheetSectionID_CACHEITEM = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace
