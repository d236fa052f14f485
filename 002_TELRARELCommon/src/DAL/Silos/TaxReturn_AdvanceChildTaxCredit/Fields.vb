' Column names of the advance child tax credit result set, used as keys in Field lookups by the
' API and CacheItem code.
Namespace DAL.Silos.TaxReturn_AdvanceChildTaxCredit

    Public Module Fields

        Public ADVANCECHILDTAXCREDITYNANSWERID As String = "ADVANCECHILDTAXCREDITYNANSWERID"
        ''' <summary>
        ''' ApplyLinq filters rows by this column, and rows with a null value always pass.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public TAXYEAR As String = "TAXYEAR"
        Public HASTAXADVANCECHILDTAXCREDIT As String = "HASTAXADVANCECHILDTAXCREDIT"
        Public HASTAXRETURNFILE_ADVANCECHILDTAXCREDIT As String = "HASTAXRETURNFILE_ADVANCECHILDTAXCREDIT"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public VERSIONNO As String = "VERSIONNO"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        ''' <summary>
        ''' After a save, this column gives the name written to the change log.
        ''' </summary>
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"

    End Module

End Namespace
