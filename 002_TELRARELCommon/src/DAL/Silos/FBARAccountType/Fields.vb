' Names the FBARAccountType result columns as module-level strings, so data rows are indexed by
' these values rather than by literal text.
Namespace DAL.Silos.FBARAccountType
 Public Module Fields
  ''' <summary>
  ''' ApplyLinq reads this column as Integer? to keep only the rows matching the requested ID.
  ''' </summary>
  Public FBARACCOUNTTYPEID As String = "FBARACCOUNTTYPEID"
  Public FBARACCOUNTTYPENAME As String = "FBARACCOUNTTYPENAME"
  Public ISLIFEINSURANCE As String = "ISLIFEINSURANCE"
  Public ISOTHER As String = "ISOTHER"
  Public ISSIP As String = "ISSIP"
  Public ISTPSA As String = "ISTPSA"
  Public ACCOUNTOWNERSHIPTYPEID As String = "ACCOUNTOWNERSHIPTYPEID"
  Public ISBANK As String = "ISBANK"
  Public HASSIPCRITERIA As String = "HASSIPCRITERIA"
  Public HASSHARES As String = "HASSHARES"
  Public ISEMPLOYERPENSION As String = "ISEMPLOYERPENSION"
 End Module
End Namespace
