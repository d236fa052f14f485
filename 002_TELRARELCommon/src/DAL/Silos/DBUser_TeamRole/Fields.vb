Namespace DAL.Silos.DBUser_TeamRole
    ''' <summary>
    ''' Column names read from MasterData. Each must match a column the procedure returns.
    ''' </summary>
    Public Module Fields

        ' Dependant on the fields required by this cache.
        Public DBUSERID As String = "DBUSERID"
        Public DISPLAYNAME As String = "DISPLAYNAME"
        Public ISADMIN As String = "ISADMIN"
        Public ISSALESPERSON As String = "ISSALESPERSON"
        Public ISTAXCONTACT As String = "ISTAXCONTACT"

    End Module
End Namespace
