' Keeps the by-client grid's cache item, and IsValid reports True only while it is set, still
' cached by ProjectEfficiency_ByClientList and unexpired, clearing it otherwise.
Imports TELRAREL.Common.Helpers

Namespace ProjectEfficiency.Details
Friend Module ProjectEfficiency_ByClientGrid_DATA
  Public Property CacheItem As Common.DAL.Framework.CacheItem
  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then
      Return False
    End If
    If Not RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If
    Return True
  End Function
End Module
End Namespace
