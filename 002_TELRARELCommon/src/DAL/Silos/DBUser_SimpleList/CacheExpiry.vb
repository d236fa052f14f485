' Declares an empty class with no members in this namespace.
Namespace DAL.Silos.DBUser_SimpleList
Public Class CacheExpiry

End Class
End Namespace
