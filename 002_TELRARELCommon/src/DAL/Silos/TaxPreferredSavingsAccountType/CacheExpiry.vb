Namespace DAL.Silos.TaxPreferredSavingsAccountType

''' <summary>
''' Declares no members, so it carries no state or behaviour.
''' </summary>
Public Class CacheExpiry



End Class

End Namespace
