Namespace DAL.Silos.TaxPFIC_SimpleList

Partial Public Class CacheExpiry



End Class

End Namespace
