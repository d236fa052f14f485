Namespace DAL.Silos.VisaType
''' <summary>
''' Column names read from usp_GetVisaType rows.
''' </summary>
Public Module Fields
    Public ISOTHER As String = "ISOTHER"
    Public VISATYPEID As String = "VISATYPEID"
    Public VISATYPENAME As String = "VISATYPENAME"
End Module
End Namespace
