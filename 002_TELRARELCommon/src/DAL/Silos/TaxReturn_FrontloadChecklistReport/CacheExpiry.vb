' Declares a class in the report namespace that has no members.
Namespace DAL.Silos.TaxReturn_FrontloadChecklistReport
Public Class CacheExpiry

End Class
End Namespace
