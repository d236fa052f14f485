Namespace DAL.Silos.HSACoverageType
''' <summary>
''' Column names read from usp_GetHSACoverageType rows.
''' </summary>
Public Module Fields
    Public HSACOVERAGETYPEID As String = "HSACOVERAGETYPEID"
    Public HSACOVERAGETYPENAME As String = "HSACOVERAGETYPENAME"
End Module
End Namespace
