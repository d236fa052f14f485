Namespace DAL.Silos.TaxPFIC_SimpleList

Public Class CacheExpiry



End Class

End Namespace
