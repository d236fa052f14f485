' Declares the Country_PhoneCode CacheExpiry class, whose body is empty.
Namespace DAL.Silos.Country_PhoneCode
Public Class CacheExpiry
End Class
End Namespace
