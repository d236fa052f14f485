' Declares the Country CacheExpiry class, whose body is empty.
Namespace DAL.Silos.Country
Public Class CacheExpiry
End Class
End Namespace
