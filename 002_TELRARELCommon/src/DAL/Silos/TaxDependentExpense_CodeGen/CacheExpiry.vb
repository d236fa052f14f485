' Declares CacheExpiry with no members, so it holds no state or behavior.
Namespace DAL.Silos.TaxDependentExpense_CodeGen

	Public Class CacheExpiry

	End Class

End Namespace
