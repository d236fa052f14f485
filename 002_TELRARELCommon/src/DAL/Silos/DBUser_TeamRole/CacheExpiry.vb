' Declares an empty CacheExpiry class for the team-role cache namespace.
Namespace DAL.Silos.DBUser_TeamRole
	Public Class CacheExpiry

	End Class
End Namespace
