Namespace DAL.Silos.IncomeType
''' <summary>
''' Column names read from usp_GetIncomeType rows.
''' </summary>
Public Module Fields
    Public INCOMETYPENAME As String = "INCOMETYPENAME"
    Public ISOTHER As String = "ISOTHER"
End Module
End Namespace
