' Declares a CacheExpiry class with no members or behaviour.
Namespace DAL.Silos.ProjectQuality_ToDoList
Public Class CacheExpiry

End Class
End Namespace
