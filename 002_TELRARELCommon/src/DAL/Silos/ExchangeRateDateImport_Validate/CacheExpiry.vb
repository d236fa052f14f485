Namespace DAL.Silos.ExchangeRateDateImport_Validate
    ''' <summary>
    ''' Called after every validation run, whether the procedure succeeded or failed.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Expires all cache related to *not a save*
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            '' NO CODE REQUIRED

        End Sub

    End Class
End Namespace
