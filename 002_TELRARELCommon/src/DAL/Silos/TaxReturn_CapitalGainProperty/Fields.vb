' Gives the column names of the capital-gain-property tax-return rows, used to read DataRow fields
' by name. CacheItem filters on CLIENTID.
Namespace DAL.Silos.TaxReturn_CapitalGainProperty

    Public Module Fields

        Public CAPITALGAINPROPERTYYNANSWERID As String = "CAPITALGAINPROPERTYYNANSWERID"
        ''' <summary>
        ''' Row-level filtering compares this column with the user's allowed client IDs, and a null
        ''' value here passes.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public HASTAXCAPITALGAINPROPERTY As String = "HASTAXCAPITALGAINPROPERTY"
        Public HASTAXRETURNFILE_CAPITALGAINPROPERTY As String = "HASTAXRETURNFILE_CAPITALGAINPROPERTY"
        Public TAXYEAR As String = "TAXYEAR"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"

    End Module
End Namespace
