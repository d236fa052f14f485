' Declares an empty CacheExpiry class in the ProjectEfficiency_List namespace.
Namespace DAL.Silos.ProjectEfficiency_List
Public Class CacheExpiry
End Class
End Namespace
