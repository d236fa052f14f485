' Declares an empty CacheExpiry class with no members or behaviour.
Namespace DAL.Silos.TaxSelfEmploymentVehicle_CodeGen
    Public Class CacheExpiry

    End Class
End Namespace
