' Declares an empty CacheExpiry class with no members.
Namespace DAL.Silos.ClientPrice_PrevYear

    Public Class CacheExpiry

    End Class


End Namespace
