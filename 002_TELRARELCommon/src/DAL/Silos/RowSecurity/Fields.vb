Namespace DAL.Silos.RowSecurity
''' <summary>
''' Column names read from usp_Permissions_GetRowSecurity rows.
''' </summary>
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
End Module
End Namespace
