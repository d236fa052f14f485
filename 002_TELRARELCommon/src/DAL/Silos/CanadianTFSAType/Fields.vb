' Column names of the CanadianTFSAType result set, used to read rows by name.
Namespace DAL.Silos.CanadianTFSAType

  Public Module Fields
    Public CANADIANTFSATYPEID As String = "CANADIANTFSATYPEID"
    Public CANADIANTFSATYPENAME As String = "CANADIANTFSATYPENAME"
    Public ISANNUITYCONTRACT As String = "ISANNUITYCONTRACT"
  End Module

End Namespace
