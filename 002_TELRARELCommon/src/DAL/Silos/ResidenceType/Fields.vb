Namespace DAL.Silos.ResidenceType
''' <summary>
''' Column names read from usp_GetResidenceType rows.
''' </summary>
Public Module Fields
    Public RESIDENCETYPEID As String = "RESIDENCETYPEID"
    Public RESIDENCETYPENAME As String = "RESIDENCETYPENAME"
End Module
End Namespace
