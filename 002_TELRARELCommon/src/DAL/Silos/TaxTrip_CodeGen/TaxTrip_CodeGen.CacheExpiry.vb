' Declares an empty CacheExpiry class for this silo; it has no members.
Namespace DAL.Silos.TaxTrip_CodeGen

    Public Class CacheExpiry

    End Class

End Namespace
