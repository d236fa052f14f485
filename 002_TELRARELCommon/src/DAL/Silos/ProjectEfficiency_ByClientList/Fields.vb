' Names the columns of the result table, each string matching its identifier, so that ApplyLinq
' can read MasterData fields by name.
Namespace DAL.Silos.ProjectEfficiency_ByClientList
Public Module Fields
    ''' <summary>
    ''' CLIENTID, JOBTITLEGROUPID, PARENTUSERGROUPID, TEAMMEMBERUID, LOCATIONID and
    ''' ISTEAMMEMBERACTIVE are the filter columns. If a name differs from the returned column,
    ''' row.Field throws and the error surfaces as the wrapped Linq filtering exception.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public JOBTITLEGROUPID As String = "JOBTITLEGROUPID"
    Public JOBTITLEGROUPNAME As String = "JOBTITLEGROUPNAME"
    Public JOBTITLENAME As String = "JOBTITLENAME"
    Public PARENTUSERGROUPID As String = "PARENTUSERGROUPID"
    Public TEAMMEMBERUID As String = "TEAMMEMBERUID"
    Public TEAMMEMBERUSERDISPLAYNAME As String = "TEAMMEMBERUSERDISPLAYNAME"
    ''' <summary>
    ''' The hour totals and display names below are not read by ApplyLinq.
    ''' </summary>
    Public TOTALEFFICIENCYHOURS As String = "TOTALEFFICIENCYHOURS"
    Public TOTALTIMESHEETHOURS As String = "TOTALTIMESHEETHOURS"
    Public USERGROUPNAME As String = "USERGROUPNAME"
    Public LOCATIONID As String = "LOCATIONID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public OFFICEID As String = "OFFICEID"
    Public OFFICEID_SERVICELINEID As String = "OFFICEID_SERVICELINEID"
    Public ISNOTCOMPLETE As String = "ISNOTCOMPLETE"
    Public TOTALPENDINGEFFICIENCYHOURS As String = "TOTALPENDINGEFFICIENCYHOURS"
    Public ISCOMPLETE As String = "ISCOMPLETE"
    Public ISTEAMMEMBERACTIVE As String = "ISTEAMMEMBERACTIVE"
    Public TOTALPENDINGNOTWORKABLEEFFICIENCYHOURS As String = "TOTALPENDINGNOTWORKABLEEFFICIENCYHOURS"
    Public TOTALPENDINGWORKABLENONURGENTEFFICIENCYHOURS As String = "TOTALPENDINGWORKABLENONURGENTEFFICIENCYHOURS"
    Public TOTALPENDINGWORKABLEURGENTEFFICIENCYHOURS As String = "TOTALPENDINGWORKABLEURGENTEFFICIENCYHOURS"
End Module
End Namespace
