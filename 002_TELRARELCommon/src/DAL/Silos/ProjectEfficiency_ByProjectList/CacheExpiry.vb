' Declares CacheExpiry, an empty class with no members or behaviour.
Namespace DAL.Silos.ProjectEfficiency_ByProjectList

    Public Class CacheExpiry


    End Class

End Namespace
