' Provider type column names; CacheItem.ApplyLinq filters on PROVIDERTYPEID.
Namespace DAL.Silos.ProviderType
Public Module Fields
    Public PROVIDERTYPEID As String = "PROVIDERTYPEID"
    Public PROVIDERTYPENAME As String = "PROVIDERTYPENAME"
    Public ISNOTUS As String = "ISNOTUS"
End Module
End Namespace
