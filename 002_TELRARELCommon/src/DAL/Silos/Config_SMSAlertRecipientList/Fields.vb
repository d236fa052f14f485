Namespace DAL.Silos.Config_SMSAlertRecipientList
''' <summary>
''' Column names read from usp_System_GetConfig_SMSAlertRecipientList rows.
''' </summary>
Public Module Fields
    Public CONFIG_SMSALERTRECIPIENTLISTID As String = "CONFIG_SMSALERTRECIPIENTLISTID"
    Public CONFIG_SMSALERTRECIPIENTLISTNAME As String = "CONFIG_SMSALERTRECIPIENTLISTNAME"
End Module
End Namespace
