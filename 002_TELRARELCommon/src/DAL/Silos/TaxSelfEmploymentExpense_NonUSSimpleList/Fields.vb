Namespace DAL.Silos.TaxSelfEmploymentExpense_NonUSSimpleList
    ''' <summary>
    ''' Names the result-set columns as module-level strings. ApplyLinq reads CLIENTID, TAXRETURNID
    ''' and TAXSELFEMPLOYMENTID through them when filtering cached rows.
    ''' </summary>
    Public Module Fields

        Public CLIENTID As String = "CLIENTID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXSELFEMPLOYMENTEXPENSEID As String = "TAXSELFEMPLOYMENTEXPENSEID"
        Public EXPENSETYPEID As String = "EXPENSETYPEID"
        Public TAXSELFEMPLOYMENTID As String = "TAXSELFEMPLOYMENTID"
        Public EXPENSETYPENAME As String = "EXPENSETYPENAME"
        Public PRIORYEAREXPENSEAMTUSD As String = "PRIORYEAREXPENSEAMTUSD"
        Public EXPENSEAMTTEXT As String = "EXPENSEAMTTEXT"

    End Module
End Namespace
