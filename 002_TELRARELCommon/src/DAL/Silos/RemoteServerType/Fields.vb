Namespace DAL.Silos.RemoteServerType
''' <summary>
''' Column names read from usp_System_GetRemoteServerType rows.
''' </summary>
Public Module Fields
    Public REMOTESERVERTYPEID As String = "REMOTESERVERTYPEID"
    Public REMOTESERVERTYPENAME As String = "REMOTESERVERTYPENAME"
End Module
End Namespace
