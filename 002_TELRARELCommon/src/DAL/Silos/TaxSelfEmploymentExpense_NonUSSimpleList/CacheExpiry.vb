' Declares an empty CacheExpiry class that holds no members or behaviour.
Namespace DAL.Silos.TaxSelfEmploymentExpense_NonUSSimpleList
    Public Class CacheExpiry

    End Class

End Namespace
