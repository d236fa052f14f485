' Names the columns of the list's result table as upper-case strings, so row values can be read by
' name; ApplyLinq reads six of them to filter cached rows.
Namespace DAL.Silos.Project_DIHKPIPerformanceList
Public Module Fields
    Public COMPLETEDDATE As String = "COMPLETEDDATE"
    Public INHOUSEDAYS As String = "INHOUSEDAYS"
    Public INHOUSEKPIDAYS As String = "INHOUSEKPIDAYS"
    Public PROJECTFULLNAME As String = "PROJECTFULLNAME"
    Public PROJECTID As String = "PROJECTID"
    Public OFFICEID As String = "OFFICEID"
    Public OFFICENAME As String = "OFFICENAME"
    Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"
    Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
    Public INHOUSEKPIREPORTSTATUSNAME As String = "INHOUSEKPIREPORTSTATUSNAME"
    Public PROJECTCOMPLEXITYID As String = "PROJECTCOMPLEXITYID"
    Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"
    ''' <summary>
    ''' ApplyLinq reads this column as a non-nullable Boolean, so a DBNull value there makes
    ''' filtering fail.
    ''' </summary>
    Public HASNOPARENTPROJECT As String = "HASNOPARENTPROJECT"
    Public HASPARENTPROJECT As String = "HASPARENTPROJECT"
    Public INHOUSEKPIREPORTSTATUSID As String = "INHOUSEKPIREPORTSTATUSID"
    ''' <summary>
    ''' Holds the column ApplyLinq compares with the OfficeID_ServiceLineID filter.
    ''' </summary>
    Public OFFICEID_SERVICELINEID As String = "OFFICEID_SERVICELINEID"
    Public OFFICEID_SERVICELINENAME As String = "OFFICEID_SERVICELINENAME"
    Public TAXYEARCOUNT As String = "TAXYEARCOUNT"
End Module
End Namespace
