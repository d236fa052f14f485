' Declares an empty CacheExpiry class in the TeamLeave_List namespace.
Namespace DAL.Silos.TeamLeave_List
Public Class CacheExpiry
End Class
End Namespace
