' Declares an empty CacheExpiry class with no members or behaviour.
Namespace DAL.Silos.ProjectEfficiency_ByTeamMemberList
    Public Class CacheExpiry

    End Class
End Namespace
