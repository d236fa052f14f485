' Declares an empty CacheExpiry class in the FileSubType namespace.
Namespace DAL.Silos.FileSubType
Public Class CacheExpiry

End Class
End Namespace
