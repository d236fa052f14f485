' Keeps the by-project grid's cache item, and IsValid reports True only while it is set, still
' cached by ProjectEfficiency_ByProjectList and unexpired, clearing it otherwise.
Imports TELRAREL.Common.Helpers

Namespace ProjectEfficiency.Details
Friend Module ProjectEfficiency_ByProjectGrid_DATA
  Public Property CacheItem As Common.DAL.Framework.CacheItem
  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then
      Return False
    End If
    If Not RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If
    Return True
  End Function
End Module
End Namespace
