Namespace DAL.Silos.BenefitType
''' <summary>
''' Column names read from usp_GetBenefitType rows.
''' </summary>
Public Module Fields
    Public BENEFITTYPEID As String = "BENEFITTYPEID"
    Public BENEFITTYPENAME As String = "BENEFITTYPENAME"
    Public ISOTHER As String = "ISOTHER"
End Module
End Namespace
