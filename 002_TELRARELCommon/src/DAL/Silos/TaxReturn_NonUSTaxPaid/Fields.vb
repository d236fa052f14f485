' Holds the column names of the TaxReturn_NonUSTaxPaid result set as shared strings. Filtering and
' other code pass them to DataRow.Field, so every lookup uses one name; CLIENTID, for example, is
' the column checked for row security.
Namespace DAL.Silos.TaxReturn_NonUSTaxPaid

  Public Module Fields

    ' Column names

    Public CLIENTID As String = "CLIENTID"
    ''' <summary>
    ''' These are fields, not Const, so each lookup reads the current value at run time.
    ''' </summary>
    Public TAXRETURNID As String = "TAXRETURNID"
    Public NONUSTAXYNANSWERID As String = "NONUSTAXYNANSWERID"
    Public HASTAXPAYMENT_NONUS As String = "HASTAXPAYMENT_NONUS"
    Public TAXYEAR As String = "TAXYEAR"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public NONUSTAXRETURNYNANSWERID As String = "NONUSTAXRETURNYNANSWERID"
    Public HASTAXRETURNFILE_NONUSTAXPAIDDOCUMENT As String = "HASTAXRETURNFILE_NONUSTAXPAIDDOCUMENT"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public WINSCREENID As String = "WINSCREENID"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    Public NONUSTAXRETURNFILEYNANSWERID As String = "NONUSTAXRETURNFILEYNANSWERID"
    Public VERSIONNO As String = "VERSIONNO"

  End Module

End Namespace
