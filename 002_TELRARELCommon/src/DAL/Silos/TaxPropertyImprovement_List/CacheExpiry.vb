' Declares an empty CacheExpiry class that has no members.
Namespace DAL.Silos.TaxPropertyImprovement_List
Public Class CacheExpiry

End Class
End Namespace
