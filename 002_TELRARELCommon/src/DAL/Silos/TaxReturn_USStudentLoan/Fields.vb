' Column names for reading this silo's result rows with Field(Of T), used by API and CacheItem.
Namespace DAL.Silos.TaxReturn_USStudentLoan
    ''' <summary>
    ''' Each value must match a column name that the read procedure returns, because Field throws
    ''' when a row has no column of that name.
    ''' </summary>
    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public USSTUDENTLOANYNANSWERID As String = "USSTUDENTLOANYNANSWERID"
        Public HASTAXRETURNFILE_USSTUDENTLOAN As String = "HASTAXRETURNFILE_USSTUDENTLOAN"
        Public TAXYEAR As String = "TAXYEAR"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public HASTAXRETURNFILE_USSTUDENTLOANEXPENSE As String = "HASTAXRETURNFILE_USSTUDENTLOANEXPENSE"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    End Module
End Namespace
