' Key strings, each equal to its own field name in capitals, naming the result fields of the DIHK
' KPI performance summary list. Code can refer to fields through these rather than typing the
' literals.
Namespace DAL.Silos.Project_DIHKPIPerformanceSummaryList

  Public Module Fields
    Public PROJECTCOUNT As String = "PROJECTCOUNT"
    Public PROJECTPERCENT As String = "PROJECTPERCENT"
    Public OFFICEID As String = "OFFICEID"
    Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"
    Public PROJECTCOMPLEXITYID As String = "PROJECTCOMPLEXITYID"
    Public HASNOPARENTPROJECT As String = "HASNOPARENTPROJECT"
    Public INHOUSEKPIREPORTSTATUSID As String = "INHOUSEKPIREPORTSTATUSID"
    Public INHOUSEKPIREPORTSTATUSNAME As String = "INHOUSEKPIREPORTSTATUSNAME"
    Public OFFICEID_SERVICELINEID As String = "OFFICEID_SERVICELINEID"
    Public PROJECTTAXYEARCOUNT As String = "PROJECTTAXYEARCOUNT"
    Public PROJECTTAXYEARPERCENT As String = "PROJECTTAXYEARPERCENT"
  End Module

End Namespace
