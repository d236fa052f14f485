' Declares an empty CacheExpiry class with no members.
Imports Microsoft.Data.SqlClient
Namespace DAL.Silos.TaxReturn_FBAR
    Public Class CacheExpiry

    End Class
End Namespace
