Namespace DAL.Silos.Config_Deployment
''' <summary>
''' Column names read from usp_System_GetConfig_Deployment rows.
''' </summary>
Public Module Fields
    Public CONFIG_DEPLOYMENTID As String = "CONFIG_DEPLOYMENTID"
    Public CONFIG_DEPLOYMENTNAME As String = "CONFIG_DEPLOYMENTNAME"
End Module
End Namespace
