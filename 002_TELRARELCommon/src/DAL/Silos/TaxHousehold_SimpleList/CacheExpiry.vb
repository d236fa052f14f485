Namespace DAL.Silos.TaxHousehold_SimpleList

	''' <summary>
	''' Declares a public class that has no members and defines no behavior.
	''' </summary>
	Public Class CacheExpiry

	End Class

End Namespace
