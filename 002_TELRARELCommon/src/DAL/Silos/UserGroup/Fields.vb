Namespace DAL.Silos.UserGroup
''' <summary>
''' Column names read from usp_GetUserGroup rows.
''' </summary>
Public Module Fields
    Public USERGROUPID As String = "USERGROUPID"
    Public USERGROUPNAME As String = "USERGROUPNAME"
End Module
End Namespace
