' Declares a class with no members for this read-only silo.
Namespace DAL.Silos.EngagementLetter_IsTermsEmailRequired
Public Class CacheExpiry

End Class
End Namespace
