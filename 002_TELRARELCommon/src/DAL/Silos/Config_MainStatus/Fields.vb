Namespace DAL.Silos.Config_MainStatus
''' <summary>
''' Column names read from usp_System_GetConfig_MainStatus rows.
''' </summary>
Public Module Fields
    Public CONFIG_MAINSTATUSID As String = "CONFIG_MAINSTATUSID"
    Public CONFIG_MAINSTATUSNAME As String = "CONFIG_MAINSTATUSNAME"
End Module
End Namespace
