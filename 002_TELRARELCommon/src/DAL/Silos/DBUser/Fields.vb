Namespace DAL.Silos.DBUser
''' <summary>
''' Column names read from usp_Permissions_GetDBUser rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each value repeats its member name exactly, and these strings serve as column keys, so
    ''' editing one changes which column of the procedure's result rows is read.
    ''' </summary>
    Public COMPANYNAME As String = "COMPANYNAME"
    Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public EMAILREMOTESERVERID As String = "EMAILREMOTESERVERID"
    Public ISWEBUSER As String = "ISWEBUSER"
    Public TEMPORARYPASSWORD As String = "TEMPORARYPASSWORD"
    Public TWOFACTORACCESSCODE As String = "TWOFACTORACCESSCODE"
    Public TWOFACTORSECRETKEY As String = "TWOFACTORSECRETKEY"
    Public USERNAME As String = "USERNAME"
End Module
End Namespace
