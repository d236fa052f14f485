Namespace DAL.Silos.EmployerType
''' <summary>
''' Column names read from usp_GetEmployerType rows.
''' </summary>
Public Module Fields
    Public EMPLOYERTYPEID As String = "EMPLOYERTYPEID"
    Public EMPLOYERTYPENAME As String = "EMPLOYERTYPENAME"
    Public ISOTHER As String = "ISOTHER"
End Module
End Namespace
