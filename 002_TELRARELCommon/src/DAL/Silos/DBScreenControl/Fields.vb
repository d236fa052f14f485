Namespace DAL.Silos.DBScreenControl
''' <summary>
''' Column names read from usp_GetDBScreenControl rows.
''' </summary>
Public Module Fields
    Public CONTROLFULLNAME As String = "CONTROLFULLNAME"
    Public SCREENCONTROLID As String = "SCREENCONTROLID"
End Module
End Namespace
