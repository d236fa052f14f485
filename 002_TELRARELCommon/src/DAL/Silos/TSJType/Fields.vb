Namespace DAL.Silos.TSJType
''' <summary>
''' Column names read from usp_GetTSJType rows.
''' </summary>
Public Module Fields
    Public TSJTYPEID As String = "TSJTYPEID"
    Public TSJTYPENAME As String = "TSJTYPENAME"
End Module
End Namespace
