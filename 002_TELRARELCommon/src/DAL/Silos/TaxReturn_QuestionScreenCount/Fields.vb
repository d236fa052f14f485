' Column names of the TaxReturn_QuestionScreenCount result set, used with DataRow.Field to read
' values by name.
Namespace DAL.Silos.TaxReturn_QuestionScreenCount
Public Module Fields
    ''' <summary>
    ''' ApplyLinq checks this column against the user's row-security client list; rows where it is
    ''' Nothing always pass.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public ISCANCELLED As String = "ISCANCELLED"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public NATIONALITYTYPEID As String = "NATIONALITYTYPEID"
    Public TAXRETURNCOUNT As String = "TAXRETURNCOUNT"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public TAXYEAR As String = "TAXYEAR"
    Public ISQUESTIONSCREENCOMPLETE As String = "ISQUESTIONSCREENCOMPLETE"
    Public QUESTIONSCREENCOMPLETEPERCENT As String = "QUESTIONSCREENCOMPLETEPERCENT"
    Public TAXRETURNSTATUSID_ISOPEN As String = "TAXRETURNSTATUSID_ISOPEN"
    Public ISDATASUBMISSIONREPORTREQUIRED As String = "ISDATASUBMISSIONREPORTREQUIRED"
    Public DATASUBMISSIONREPORTFILEREFID As String = "DATASUBMISSIONREPORTFILEREFID"
    Public HASCONSENT As String = "HASCONSENT"
    Public TAXRETURNOPENCOUNT As String = "TAXRETURNOPENCOUNT"
End Module
End Namespace
