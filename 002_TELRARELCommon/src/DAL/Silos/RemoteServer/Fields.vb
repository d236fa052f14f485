Namespace DAL.Silos.RemoteServer
''' <summary>
''' Column names read from usp_System_GetRemoteServer rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each value is the column name itself, passed to DataRow.Field to read a column from
    ''' MasterData rows.
    ''' </summary>
    Public ISAUTODELETE As String = "ISAUTODELETE"
    Public LOGINPASSWORD As String = "LOGINPASSWORD"
    Public PORT As String = "PORT"
    ''' <summary>
    ''' ApplyLinq reads this column as Integer? and compares it with the requested RemoteServerID to
    ''' filter rows.
    ''' </summary>
    Public REMOTESERVERID As String = "REMOTESERVERID"
    Public SERVERNAME As String = "SERVERNAME"
    Public USERNAME As String = "USERNAME"
    Public REMOTESERVERNAME As String = "REMOTESERVERNAME"
    ''' <summary>
    ''' Not used in filtering, which is why [Get] requires an exact type match.
    ''' </summary>
    Public REMOTESERVERTYPEID As String = "REMOTESERVERTYPEID"
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public EMAILSIGNATURE As String = "EMAILSIGNATURE"
    Public ISSECURE As String = "ISSECURE"
    Public ROOTFOLDER As String = "ROOTFOLDER"
    Public UNCFOLDER As String = "UNCFOLDER"
End Module
End Namespace
