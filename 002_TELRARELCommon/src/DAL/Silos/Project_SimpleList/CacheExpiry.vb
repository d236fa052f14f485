' Declares an empty CacheExpiry class for Project_SimpleList.
Namespace DAL.Silos.Project_SimpleList
Public Class CacheExpiry
End Class
End Namespace
