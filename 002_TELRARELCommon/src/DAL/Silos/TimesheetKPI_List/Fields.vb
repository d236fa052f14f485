' Column names of the TimesheetKPI_List result table, each holding the same text as its own field
' name. ApplyLinq reads its filter columns through these names, so renaming a column means
' changing it here as well.
Namespace DAL.Silos.TimesheetKPI_List

  Public Module Fields
 
    ''' <summary>
    ''' ApplyLinq reads this column as Boolean and reads the four ID filter columns as nullable
    ''' Int32.
    ''' </summary>
    Public ISMISSINGHOURS As String = "ISMISSINGHOURS"
 
    Public JOBTITLEGROUPID As String = "JOBTITLEGROUPID"
 
    Public JOBTITLEGROUPNAME As String = "JOBTITLEGROUPNAME"
 
    Public JOBTITLENAME As String = "JOBTITLENAME"
 
    Public LOCATIONID As String = "LOCATIONID"
 
    Public LOCATIONNAME As String = "LOCATIONNAME"
 
    Public MISSINGHOURS As String = "MISSINGHOURS"
 
    Public PARENTUSERGROUPID As String = "PARENTUSERGROUPID"
 
    Public TEAMMEMBERUID As String = "TEAMMEMBERUID"
 
    Public TEAMMEMBERUSERDISPLAYNAME As String = "TEAMMEMBERUSERDISPLAYNAME"
 
    Public TIMESHEETDATE As String = "TIMESHEETDATE"
 
    Public TIMESHEETHOURS As String = "TIMESHEETHOURS"
 
    Public USERGROUPNAME As String = "USERGROUPNAME"
 
    Public WORKINGHOURS As String = "WORKINGHOURS"
 
    Public TIMESHEETYEAR As String = "TIMESHEETYEAR"
 
  End Module

End Namespace
