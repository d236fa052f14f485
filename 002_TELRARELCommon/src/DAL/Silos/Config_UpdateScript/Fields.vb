Namespace DAL.Silos.Config_UpdateScript
''' <summary>
''' Column names read from usp_System_GetConfig_UpdateScript rows.
''' </summary>
Public Module Fields
    Public CONFIG_UPDATESCRIPTID As String = "CONFIG_UPDATESCRIPTID"
    Public CONFIG_UPDATESCRIPTNAME As String = "CONFIG_UPDATESCRIPTNAME"
End Module
End Namespace
