' Holds one module-wide cache item for the tax-return list grid; IsValid is True only while it is
' set, still cached, and unexpired, otherwise clearing it.
Imports TELRAREL.Common

Namespace TaxReturn.List
Module Grid_DATA

#Region "ADMIN PERMISSION CACHE ITEM(s)"

    Public Property CacheItem() As DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        If Not Common.Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= System.DateTime.Now Then CacheItem = Nothing : Return False

        Return True

    End Function

#End Region

End Module
End Namespace
