' Column-name constants for the forced-logout result set, each value equal to its name.
Namespace DAL.Silos.DBUser_ForcedLogOut
Public Module Fields

#Region "Fields"
  Public DBUSERID As String = "DBUSERID"
  Public FORCEDLOGOUTDATETIME As String = "FORCEDLOGOUTDATETIME"
  Public ISDEPLOYMENTINPROGRESS As String = "ISDEPLOYMENTINPROGRESS"
  Public LOGOUTNOTES As String = "LOGOUTNOTES"
#End Region

End Module
End Namespace
