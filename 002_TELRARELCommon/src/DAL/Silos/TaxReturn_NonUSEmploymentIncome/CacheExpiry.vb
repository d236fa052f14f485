' Declares the class CacheExpiry, which has no members.
Namespace DAL.Silos.TaxReturn_NonUSEmploymentIncome

	Public Class CacheExpiry
		
	End Class
		
End Namespace
