' Declares an empty class for ISAType cache expiry lookups, with no members.
Namespace DAL.Silos.ISAType
	Public Class CacheExpiry

#Region "Lookup Expiries"

#End Region


	End Class
End Namespace
