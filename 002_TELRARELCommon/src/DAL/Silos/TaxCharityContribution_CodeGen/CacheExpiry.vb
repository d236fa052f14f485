' Declares CacheExpiry as a class with no members.
Namespace DAL.Silos.TaxCharityContribution_CodeGen

    Public Class CacheExpiry
    End Class

End Namespace
