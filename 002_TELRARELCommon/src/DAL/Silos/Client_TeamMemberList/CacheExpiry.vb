' Declares an empty CacheExpiry class in the Client_TeamMemberList namespace.
Namespace DAL.Silos.Client_TeamMemberList
  Public Class CacheExpiry

  End Class
End Namespace
