Namespace DAL.Silos.TwoFactorType
''' <summary>
''' Column names read from usp_Permissions_GetTwoFactorType rows.
''' </summary>
Public Module Fields
    Public TWOFACTORTYPEID As String = "TWOFACTORTYPEID"
    Public TWOFACTORTYPENAME As String = "TWOFACTORTYPENAME"
End Module
End Namespace
