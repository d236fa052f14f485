Namespace DAL.Silos.DBChangeLogKey
''' <summary>
''' Column names read from usp_GetDBChangeLogKey rows.
''' </summary>
Public Module Fields
    Public CHANGELOGKEYNAME As String = "CHANGELOGKEYNAME"
    Public PROCROOTID As String = "PROCROOTID"
End Module
End Namespace
