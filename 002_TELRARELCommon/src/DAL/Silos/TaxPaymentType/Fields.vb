' Column-name constants for TaxPaymentType rows; ApplyLinq filters on TAXPAYMENTTYPEID.
Namespace DAL.Silos.TaxPaymentType
Public Module Fields
    Public TAXPAYMENTTYPEID As String = "TAXPAYMENTTYPEID"
    Public TAXPAYMENTTYPENAME As String = "TAXPAYMENTTYPENAME"
    Public ISPAYMENT As String = "ISPAYMENT"
End Module
End Namespace
