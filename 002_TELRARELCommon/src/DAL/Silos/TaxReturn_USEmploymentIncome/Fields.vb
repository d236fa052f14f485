' Names the result-set columns as strings so rows can be read by name, as ApplyLinq does with
' CLIENTID for row security. These are Public mutable fields, not constants, so any assignment
' changes the name used by every reader.
Namespace DAL.Silos.TaxReturn_USEmploymentIncome
    Public Module Fields

        ''' <summary>
        ''' Must match the procedure's column name, because Field looks the column up by this name
        ''' and fails if it is missing.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public HASTAXRETURNFILE_USEMPLOYMENT As String = "HASTAXRETURNFILE_USEMPLOYMENT"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public TAXYEAR As String = "TAXYEAR"
        Public USEMPLOYMENTSTOCKOPTIONYNANSWERID As String = "USEMPLOYMENTSTOCKOPTIONYNANSWERID"
        Public USEMPLOYMENTYNANSWERID As String = "USEMPLOYMENTYNANSWERID"
        Public VERSIONNO As String = "VERSIONNO"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public HASTAXEMPLOYMENTSTOCKOPTION_US As String = "HASTAXEMPLOYMENTSTOCKOPTION_US"

        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
        Public USEMPLOYMENTSTOCKOPTIONFILEYNANSWERID As String = "USEMPLOYMENTSTOCKOPTIONFILEYNANSWERID"

    End Module
End Namespace
