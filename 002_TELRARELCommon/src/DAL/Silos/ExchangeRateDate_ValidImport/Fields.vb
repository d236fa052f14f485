' Holds one public string per column name, each equal to its own identifier, for use instead of
' literals.
Namespace DAL.Silos.ExchangeRateDate_ValidImport
    Public Module Fields
        Public CURRENCYCODE As String = "CURRENCYCODE"
        Public EXCHANGERATEDATE As String = "EXCHANGERATEDATE"
        Public IMPORTID As String = "IMPORTID"
        Public ROWNO As String = "ROWNO"
        Public EXCHANGERATESOURCENAME As String = "EXCHANGERATESOURCENAME"
        Public EXCHANGERATETOUSD As String = "EXCHANGERATETOUSD"
    End Module
End Namespace
