Namespace DAL.Silos.Client_ReadyToSendToCCH
''' <summary>
''' Column names read from usp_GetClient_ReadyToSendToCCH rows.
''' </summary>
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTREF As String = "CLIENTREF"
End Module
End Namespace
