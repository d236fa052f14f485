Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Namespace ClientExtensionType.List
Module Grid_DATA
    'Properties
    Public Property CacheItem As CacheItem

    'Procedures
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If Not Helpers.RENNONOR.DataLayer.ClientExtensionType_List.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function

End Module
End Namespace
