' Declares an empty CacheExpiry class in this namespace, with no members.
Namespace DAL.Silos.DBUser_ForcedLogOut
Public Class CacheExpiry

End Class
End Namespace
