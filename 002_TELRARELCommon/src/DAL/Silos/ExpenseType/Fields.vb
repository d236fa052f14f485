' Holds the column names of expense type rows; ApplyLinq reads EXPENSETYPEID and
' ISALLTAXSELFEMPLOYMENT through them.
Namespace DAL.Silos.ExpenseType
Public Module Fields

    Public EXPENSETYPEID As String = "EXPENSETYPEID"
    Public EXPENSETYPENAME As String = "EXPENSETYPENAME"
    Public EXPENSECATEGORYID As String = "EXPENSECATEGORYID"
    Public ISOTHER As String = "ISOTHER"
    Public ISALLTAXSELFEMPLOYMENT As String = "ISALLTAXSELFEMPLOYMENT"

End Module
End Namespace
