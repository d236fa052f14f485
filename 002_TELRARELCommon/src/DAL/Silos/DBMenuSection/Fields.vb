Namespace DAL.Silos.DBMenuSection
''' <summary>
''' Column names read from usp_Permissions_GetDBMenuSection rows.
''' </summary>
Public Module Fields
    Public DBMENUSECTIONID As String = "DBMENUSECTIONID"
    Public DBMENUSECTIONNAME As String = "DBMENUSECTIONNAME"
End Module
End Namespace
