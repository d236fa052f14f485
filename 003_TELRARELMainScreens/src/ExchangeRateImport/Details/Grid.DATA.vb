' Two modules each hold one cached result for the exchange-rate import grids: one for rows that
' passed validation and one for rows that failed. Each module's IsValid decides whether its cached
' item can still be used. When it cannot, IsValid clears the reference, so later calls fail at the
' null check.
Imports TELRAREL.Common.DAL.Framework

Namespace ExchangeRateImport.Details
Module ExchangeRate_ValidImportGrid_DATA


    Public Property CacheItem As CacheItem


    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If

        ' The item is stale if the data layer no longer has its cache ID or its expiry time has
        ' already passed. In either case the reference is dropped.
        If Not Common.Helpers.RENNONOR.DataLayer.ExchangeRate_ValidImport.CacheExists(CacheItem.CacheItemID) _
               Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function

End Module

Module ExchangeRate_InvalidImportGrid_DATA


    Public Property CacheItem As CacheItem


    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If

        ' This is the same staleness rule as the valid-import module, but it checks the
        ' invalid-import cache.
        If Not Common.Helpers.RENNONOR.DataLayer.ExchangeRate_InvalidImport.CacheExists(CacheItem.CacheItemID) _
               Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function

End Module
End Namespace
