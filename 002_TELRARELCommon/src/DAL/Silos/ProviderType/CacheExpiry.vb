' Declares an empty CacheExpiry class for ProviderType.
Namespace DAL.Silos.ProviderType
Public Class CacheExpiry
End Class
End Namespace
