' Declares an empty class with no members in this namespace.
Namespace DAL.Silos.ProjectQuality_ReportList
Public Class CacheExpiry

End Class
End Namespace
