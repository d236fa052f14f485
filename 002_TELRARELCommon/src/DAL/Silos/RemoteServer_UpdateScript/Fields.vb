Namespace DAL.Silos.RemoteServer_UpdateScript
''' <summary>
''' Column names read from usp_System_GetRemoteServer_UpdateScript rows.
''' </summary>
Public Module Fields
    Public REMOTESERVER_UPDATESCRIPTID As String = "REMOTESERVER_UPDATESCRIPTID"
    Public REMOTESERVER_UPDATESCRIPTNAME As String = "REMOTESERVER_UPDATESCRIPTNAME"
End Module
End Namespace
