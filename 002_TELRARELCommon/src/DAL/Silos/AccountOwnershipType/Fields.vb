Namespace DAL.Silos.AccountOwnershipType
''' <summary>
''' Column names read from usp_GetAccountOwnershipType rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' ApplyLinq reads this column as a nullable Integer to filter cached rows by the requested ID.
    ''' </summary>
    Public ACCOUNTOWNERSHIPTYPEID As String = "ACCOUNTOWNERSHIPTYPEID"
    Public ACCOUNTOWNERSHIPTYPENAME As String = "ACCOUNTOWNERSHIPTYPENAME"
    Public ISJOINTACCOUNTWITHOTHERS As String = "ISJOINTACCOUNTWITHOTHERS"
    Public ISSIGNATUREAUTHORITY As String = "ISSIGNATUREAUTHORITY"
End Module
End Namespace
