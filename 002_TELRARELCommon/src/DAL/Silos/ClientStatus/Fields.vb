Namespace DAL.Silos.ClientStatus
''' <summary>
''' Column names read from usp_GetClientStatus rows.
''' </summary>
Public Module Fields
    Public CLIENTSTATUSID As String = "CLIENTSTATUSID"
    Public CLIENTSTATUSNAME As String = "CLIENTSTATUSNAME"
End Module
End Namespace
