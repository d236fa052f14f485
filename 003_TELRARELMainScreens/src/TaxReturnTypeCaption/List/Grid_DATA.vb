' Tracks the cache item behind the grid's full list. IsValid reports whether it is set, still in
' the TaxReturnTypeCaption_All cache and unexpired, and clears it when stale.
Option Explicit On
Option Strict On
Option Infer Off

Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Business

Namespace TaxReturnTypeCaption.List

    Module Grid_DATA

        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then _
                Return False

            If Not DataLayer.TaxReturnTypeCaption_All.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

    End Module

End Namespace
