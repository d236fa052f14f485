' Names the columns of the procedure's result set as shared strings, so code that reads rows, such
' as the ApplyLinq filter, uses one spelling for each.
Namespace DAL.Silos.Project_DIRKPIPerformanceList
Public Module Fields

    Public COMPLETEDDATE As String = "COMPLETEDDATE"
    Public PROJECTFULLNAME As String = "PROJECTFULLNAME"
    Public PROJECTID As String = "PROJECTID"
    Public ROLEKPIDAYS As String = "ROLEKPIDAYS"
    Public TEAMROLEDAYS As String = "TEAMROLEDAYS"
    Public TEAMROLENAME As String = "TEAMROLENAME"
    Public OFFICEID As String = "OFFICEID"
    Public OFFICENAME As String = "OFFICENAME"
    Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"
    Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
    Public ROLEKPIREPORTSTATUSNAME As String = "ROLEKPIREPORTSTATUSNAME"
    ''' <summary>
    ''' ApplyLinq reads this column as a non-nullable Boolean when the flag filter is on, so a null
    ''' there raises the wrapped filtering exception.
    ''' </summary>
    Public HASNOPARENTPROJECT As String = "HASNOPARENTPROJECT"
    Public TEAMROLEID As String = "TEAMROLEID"
    Public HASPARENTPROJECT As String = "HASPARENTPROJECT"
    Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"
    Public ROLEKPIREPORTSTATUSID As String = "ROLEKPIREPORTSTATUSID"
    Public OFFICEID_SERVICELINENAME As String = "OFFICEID_SERVICELINENAME"

End Module
End Namespace
