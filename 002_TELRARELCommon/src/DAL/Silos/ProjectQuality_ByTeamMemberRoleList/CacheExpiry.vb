' Declares an empty class for the role-list silo; it has no members.
Namespace DAL.Silos.ProjectQuality_ByTeamMemberRoleList
    Public Class CacheExpiry

    End Class
End Namespace
