' Holds one public string per column name, each set to its own identifier, so callers can use
' these names without repeating literals.
Namespace DAL.Silos.ExchangeRateDate_InvalidImport
    Public Module Fields
        Public CURRENCYSERIESNAME As String = "CURRENCYSERIESNAME"
        Public ERRORMESSAGE As String = "ERRORMESSAGE"
        Public EXCHANGERATEDATE As String = "EXCHANGERATEDATE"
        Public IMPORTID As String = "IMPORTID"
        Public ROWNO As String = "ROWNO"
        Public SHORTERRORMESSAGE As String = "SHORTERRORMESSAGE"
        Public EXCHANGERATETOUSD As String = "EXCHANGERATETOUSD"
    End Module
End Namespace
