' Declares an empty CacheExpiry class that has no members or behaviour.
Namespace DAL.Silos.BankAccountType
Public Class CacheExpiry
End Class
End Namespace
