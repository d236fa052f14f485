' Declares an empty class with no members, fields or behaviour.
Namespace DAL.Silos.TaxHousehold_List

	Public Class CacheExpiry

	End Class

End Namespace
