' Declares CacheExpiry for the assessor list silo; it has no members.
Namespace DAL.Silos.ProjectQuality_ByAssessorList
Public Class CacheExpiry
End Class
End Namespace
