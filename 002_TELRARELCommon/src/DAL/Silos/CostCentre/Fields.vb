Namespace DAL.Silos.CostCentre
''' <summary>
''' Column names read from usp_GetCostCentre rows.
''' </summary>
Public Module Fields
    Public COSTCENTREID As String = "COSTCENTREID"
    Public COSTCENTRENAME As String = "COSTCENTRENAME"
End Module
End Namespace
