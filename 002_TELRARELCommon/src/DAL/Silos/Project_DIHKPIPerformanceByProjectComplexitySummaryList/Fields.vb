' Names data table columns as strings. ApplyLinq reads the PROJECTCOMPLEXITYID and
' INHOUSEKPIREPORTSTATUSID entries to pick columns from cached rows, and DataRow.Field throws when
' a name has no matching column, so each value must equal a column name in the returned table.
Namespace DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList
  Public Module Fields

    Public OFFICEID As String = "OFFICEID"

    Public PROJECTCOMPLEXITYID As String = "PROJECTCOMPLEXITYID"
    Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"
    Public PROJECTCOUNT As String = "PROJECTCOUNT"
    Public PROJECTPERCENT As String = "PROJECTPERCENT"

    Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"
    Public HASNOPARENTPROJECT As String = "HASNOPARENTPROJECT"
    Public INHOUSEKPIREPORTSTATUSID As String = "INHOUSEKPIREPORTSTATUSID"
    Public INHOUSEKPIREPORTSTATUSNAME As String = "INHOUSEKPIREPORTSTATUSNAME"
    Public OFFICEID_SERVICELINEID As String = "OFFICEID_SERVICELINEID"

    Public PROJECTTAXYEARCOUNT As String = "PROJECTTAXYEARCOUNT"
    Public PROJECTTAXYEARPERCENT As String = "PROJECTTAXYEARPERCENT"

  End Module
End Namespace
