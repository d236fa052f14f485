' Declares an empty class in the ReviewStatus namespace, with no members.
Namespace DAL.Silos.ReviewStatus
Public Class CacheExpiry

End Class
End Namespace
