Namespace DAL.Silos.Client_UpdateName
''' <summary>
''' Column names read from usp_GetClient_UpdateName rows.
''' </summary>
Public Module Fields
    Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
    Public USERROLEID As String = "USERROLEID"
End Module
End Namespace
