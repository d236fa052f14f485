' Declares an empty CacheExpiry class for this silo, with no members.
Namespace DAL.Silos.TaxPropertyImprovement_CodeGen

    Public Class CacheExpiry

    End Class

End Namespace
