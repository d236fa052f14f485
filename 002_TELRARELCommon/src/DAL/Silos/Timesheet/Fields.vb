' Holds the upper-case timesheet column and parameter names as public string fields, so other code
' can refer to them by field name instead of repeating the literal text.
Option Explicit On
Option Strict On
Option Infer Off

Namespace DAL.Silos.Timesheet
  'Parameters and table column names must correspond to these field names
  Public Module Fields
    Public COSTCENTREID As String = "COSTCENTREID"
    Public PROJECTID As String = "PROJECTID"
    Public TEAMMEMBERUID As String = "TEAMMEMBERUID"
    Public TIMESHEETDATE As String = "TIMESHEETDATE"
    Public TIMESHEETHOURS As String = "TIMESHEETHOURS"
    Public TIMESHEETID As String = "TIMESHEETID"
    Public TIMESHEETTYPEID As String = "TIMESHEETTYPEID"
    Public TIMESHEETSUBTYPEID As String = "TIMESHEETSUBTYPEID"
    Public CLIENTID As String = "CLIENTID"
    ''' <summary>
    ''' ISINTERNAL and ISPROJECT have no matching parameter in Save or Delete.
    ''' </summary>
    Public ISINTERNAL As String = "ISINTERNAL"
    Public ISPROJECT As String = "ISPROJECT"
  End Module

End Namespace
