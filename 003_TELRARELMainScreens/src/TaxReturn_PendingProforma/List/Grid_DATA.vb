' Holds the grid's cache handle for the pending proforma list. IsValid clears the handle and
' returns False once its cache entry is missing or expired, so later checks fail until a new
' handle is stored.
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_PendingProforma.List
Module Grid_DATA
    
    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        If Not RENNONOR.DataLayer.TaxReturn_ProformaPendingList.CacheExists(CacheItem.CacheItemID) _
            Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True

    End Function

End Module
End Namespace
