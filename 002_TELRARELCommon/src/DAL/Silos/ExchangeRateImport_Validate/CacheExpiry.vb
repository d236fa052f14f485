Namespace DAL.Silos.ExchangeRateImport_Validate
    ''' <summary>
    ''' Has no entries, so a validation run leaves every cached result in place.
    ''' </summary>
    Public Class CacheExpiry
        ' Abcense of Save or Delete methods mean there is no process controlled expiry of data in this data warehouse.

        ''' <summary>Process related cache is set to expire, because it has been invalidated by a save or delete.</summary>
        Public Shared Sub ExpireProcessRelatedCache()
        End Sub

    End Class

End Namespace
