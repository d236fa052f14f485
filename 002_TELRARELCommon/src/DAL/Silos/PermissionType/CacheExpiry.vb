' Declares the PermissionType CacheExpiry class, which has no members to call.
Namespace DAL.Silos.PermissionType
Public Class CacheExpiry
End Class
End Namespace
