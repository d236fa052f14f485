' Declares a CacheExpiry class with no members or behaviour.
Namespace DAL.Silos.ProjectStatus
Public Class CacheExpiry

End Class
End Namespace
