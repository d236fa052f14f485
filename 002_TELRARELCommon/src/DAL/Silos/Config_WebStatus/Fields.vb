Namespace DAL.Silos.Config_WebStatus
''' <summary>
''' Column names read from usp_System_GetConfig_WebStatus rows.
''' </summary>
Public Module Fields
    Public CONFIG_WEBSTATUSID As String = "CONFIG_WEBSTATUSID"
    Public CONFIG_WEBSTATUSNAME As String = "CONFIG_WEBSTATUSNAME"
End Module
End Namespace
