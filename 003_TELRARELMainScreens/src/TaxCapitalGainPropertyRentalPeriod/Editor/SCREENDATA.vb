' Holds the one cache item shared by every editor of this screen. DataBinder sets it, and IsValid
' clears it once it is stale.
Option Explicit On
Option Strict On

Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework

Namespace TaxCapitalGainPropertyRentalPeriod.Editor

Module SCREENDATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        Else
            ' Uses Or, not OrElse, so the expiry is read even when CacheExists is False; either
            ' failure clears the item.
            If RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If
        End If

    End Function

End Module
End Namespace
