' Column names for rows of the data-submission-report table, one public string per column and each
' equal to its own field name, so row lookups share a single spelling instead of repeated
' literals.
Namespace DAL.Silos.TaxReturn_DataSubmissionReport

	Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public CLIENTREF As String = "CLIENTREF"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public TAXYEAR As String = "TAXYEAR"
        Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"
        Public CONFIRMEDDATETIME As String = "CONFIRMEDDATETIME"
        Public TAXRETURNTYPEFULLNAME As String = "TAXRETURNTYPEFULLNAME"
        Public INCLSPOUSE_ISYES As String = "INCLSPOUSE_ISYES"
        Public EMAILADDRESS As String = "EMAILADDRESS"
        Public PHONENOTEXT As String = "PHONENOTEXT"
        Public CLIENTSORTNAME As String = "CLIENTSORTNAME"
    End Module

End Namespace
