Namespace DAL.Silos.TaxDividend_NonUSSimpleList
''' <summary>
''' Declares no members of its own, so it adds nothing beyond Object.
''' </summary>
Public Class CacheExpiry

End Class
End Namespace
