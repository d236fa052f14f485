' Column names for tax authority rows, read by the CacheItem LINQ filter.
Namespace DAL.Silos.TaxAuthority

    Public Module Fields
        Public ISACTIVE As String = "ISACTIVE"
        Public TAXAUTHORITYID As String = "TAXAUTHORITYID"
        Public TAXAUTHORITYNAME As String = "TAXAUTHORITYNAME"
    End Module

End Namespace
