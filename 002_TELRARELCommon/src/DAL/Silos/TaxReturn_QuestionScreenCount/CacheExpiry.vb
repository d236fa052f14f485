' Declares an empty CacheExpiry class with no members or behaviour.
Namespace DAL.Silos.TaxReturn_QuestionScreenCount
Public Class CacheExpiry

End Class
End Namespace
