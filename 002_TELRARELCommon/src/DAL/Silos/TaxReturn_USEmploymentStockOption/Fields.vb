Namespace DAL.Silos.TaxReturn_USEmploymentStockOption
    ''' <summary>
    ''' Column names returned by the stored procedure. CLIENTID drives the row security filter.
    ''' </summary>
    Public Module Fields

        ''' <summary>
        ''' Each string repeats its field name exactly, so code that looks up a result column by
        ''' these values finds it only if the procedure returns that exact spelling.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public TAXYEAR As String = "TAXYEAR"
        Public VERSIONNO As String = "VERSIONNO"
        Public WINSCREENID As String = "WINSCREENID"
        ''' <summary>
        ''' The suffixes are part of the column name, so a renamed column needs the string changed
        ''' too.
        ''' </summary>
        Public HASTAXRETURNFILE_EMPLOYMENTSTOCKOPTION As String = "HASTAXRETURNFILE_EMPLOYMENTSTOCKOPTION"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public HASTAXEMPLOYMENTSTOCKOPTION_US As String = "HASTAXEMPLOYMENTSTOCKOPTION_US"

    End Module
End Namespace
