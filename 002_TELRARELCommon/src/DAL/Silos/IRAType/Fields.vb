Namespace DAL.Silos.IRAType
''' <summary>
''' Column names read from usp_GetIRAType rows.
''' </summary>
Public Module Fields
    Public IRATYPEID As String = "IRATYPEID"
    Public IRATYPENAME As String = "IRATYPENAME"
End Module
End Namespace
