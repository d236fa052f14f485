' Names the bank account type columns that in-memory filtering reads.
Namespace DAL.Silos.BankAccountType
Public Module Fields
    Public BANKACCOUNTTYPEID As String = "BANKACCOUNTTYPEID"
    Public BANKACCOUNTTYPENAME As String = "BANKACCOUNTTYPENAME"
End Module
End Namespace
