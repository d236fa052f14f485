' Holds the column names used to read expense category rows by name.
Namespace DAL.Silos.ExpenseCategory
Public Module Fields

    Public EXPENSECATEGORYID As String = "EXPENSECATEGORYID"
    Public EXPENSECATEGORYNAME As String = "EXPENSECATEGORYNAME"

End Module
End Namespace
