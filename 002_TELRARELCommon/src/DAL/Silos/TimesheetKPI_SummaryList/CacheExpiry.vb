' Declares CacheExpiry as a class with no members in this namespace.
Namespace DAL.Silos.TimesheetKPI_SummaryList

Public Class CacheExpiry

End Class

End Namespace
