' Declares an empty CacheExpiry class for the caption list silo.
Namespace DAL.Silos.TaxReturnTypeCaption_List
Public Class CacheExpiry

End Class
End Namespace
