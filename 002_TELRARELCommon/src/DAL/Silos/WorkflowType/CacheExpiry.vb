' Declares a CacheExpiry class that has no members.
Namespace DAL.Silos.WorkflowType

	Public Class CacheExpiry

	End Class

End Namespace
