' Keeps module-wide cache entries for a grid, a required one and an optional fragment one. IsValid
' rejects and clears the first of them that is gone from its cache or expired.
Namespace DBFragmentField.Details
Friend Module CCHTaxReturnWorksheetSectionGrid_DATA

    Public Property CacheItem As Common.DAL.Framework.CacheItem

    Public Property FragmentID_CACHEITEM As Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        If Not Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnWorksheetSection.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' Reached only if the required item passed; an unset fragment item counts as valid.
        If FragmentID_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.RENNONOR.DataLayer.Fragment.CacheExists(FragmentID_CACHEITEM.CacheItemID) Or FragmentID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            FragmentID_CACHEITEM = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace
