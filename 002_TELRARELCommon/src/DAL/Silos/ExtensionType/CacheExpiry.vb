Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ExtensionType
 Public Class CacheExpiry
#Region "Proc cache calls"
  ''' <summary>
  ''' Both subs clear the same six caches, including this silo's own list, so the next Get of any of
  ''' them queries the database again. Keep the two lists in step when a related cache is added.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache() 'expire cached calls to procs in this silo that could be affected by data changes in here
    RENNONOR.DataLayer.ClientExtensionType.CacheItemList.Clear()
    RENNONOR.DataLayer.ClientExtensionType_ByProjectID.CacheItemList.Clear()
    RENNONOR.DataLayer.ClientExtensionType_List.CacheItemList.Clear()
    RENNONOR.DataLayer.ExtensionType.CacheItemList.Clear()
    RENNONOR.DataLayer.ExtensionType_ExtensionDate.CacheItemList.Clear()
    RENNONOR.DataLayer.ProjectTypeExtensionType.CacheItemList.Clear()
  End Sub
  Public Shared Sub ExpireDeleteRelatedCache() 'expire cached calls to procs in this silo that could be affected by data changes in here
    RENNONOR.DataLayer.ClientExtensionType.CacheItemList.Clear()
    RENNONOR.DataLayer.ClientExtensionType_ByProjectID.CacheItemList.Clear()
    RENNONOR.DataLayer.ClientExtensionType_List.CacheItemList.Clear()
    RENNONOR.DataLayer.ExtensionType.CacheItemList.Clear()
    RENNONOR.DataLayer.ExtensionType_ExtensionDate.CacheItemList.Clear()
    RENNONOR.DataLayer.ProjectTypeExtensionType.CacheItemList.Clear()
  End Sub
#End Region
 End Class
End Namespace
