Namespace DAL.Silos.Sex
''' <summary>
''' Column names read from usp_GetSex rows.
''' </summary>
Public Module Fields
    Public SEXID As String = "SEXID"
    Public SEXNAME As String = "SEXNAME"
End Module
End Namespace
