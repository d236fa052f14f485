' Declares an empty class with no members in the TimeZone silo.
Namespace DAL.Silos.TimeZone
Public Class CacheExpiry

End Class
End Namespace
