Namespace DAL.Silos.TaxAlimony_PaidSimpleList
	''' <summary>
	''' Declares no members and holds no state or behaviour.
	''' </summary>
	Public Class CacheExpiry

	End Class
End Namespace
