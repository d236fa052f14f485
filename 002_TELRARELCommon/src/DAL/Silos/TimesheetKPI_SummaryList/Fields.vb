' Names the columns of the TimesheetKPI_SummaryList result as string fields, each holding its own
' name; ApplyLinq reads four of them to filter rows by job title group, location, parent user
' group and team member.
Namespace DAL.Silos.TimesheetKPI_SummaryList

Public Module Fields

    ''' <summary>
    ''' Row lookups use these names, so the procedure's result columns must carry them.
    ''' </summary>
    Public JOBTITLEGROUPID As String = "JOBTITLEGROUPID"

    Public JOBTITLEGROUPNAME As String = "JOBTITLEGROUPNAME"

    Public JOBTITLENAME As String = "JOBTITLENAME"

    Public LOCATIONID As String = "LOCATIONID"

    Public LOCATIONNAME As String = "LOCATIONNAME"

    Public PARENTUSERGROUPID As String = "PARENTUSERGROUPID"

    Public TEAMMEMBERUID As String = "TEAMMEMBERUID"

    Public TEAMMEMBERUSERDISPLAYNAME As String = "TEAMMEMBERUSERDISPLAYNAME"

    Public USERGROUPNAME As String = "USERGROUPNAME"

    Public COMPLIANTTIMESHEETDAYS As String = "COMPLIANTTIMESHEETDAYS"

    Public COMPLIANTTIMESHEETPERCENT As String = "COMPLIANTTIMESHEETPERCENT"

    Public NONCOMPLIANTTIMESHEETDAYS As String = "NONCOMPLIANTTIMESHEETDAYS"

    Public PEERGROUPCOMPLIANTTIMESHEETPERCENT As String = "PEERGROUPCOMPLIANTTIMESHEETPERCENT"

    Public TOTALTIMESHEETDAYS As String = "TOTALTIMESHEETDAYS"

End Module

End Namespace
