Namespace DAL.Silos.TaxDividend_CodeGen

	''' <summary>
	''' Has no members. Deleting a dividend clears this cache through TaxDividend.CacheExpiry.
	''' </summary>
	Public Class CacheExpiry

		' nothing at the moment

	End Class

End Namespace
