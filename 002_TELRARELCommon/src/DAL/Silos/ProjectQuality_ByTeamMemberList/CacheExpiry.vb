' Declares CacheExpiry for the team member list silo; it has no members.
Namespace DAL.Silos.ProjectQuality_ByTeamMemberList
Public Class CacheExpiry
End Class
End Namespace
