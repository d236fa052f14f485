' Holds two flags about whether an exchange-rate date import exists. The constructor sets each one
' on its own, so nothing here keeps them opposite.
Namespace ExchangeRateDate.List

    Public Structure State

        Public ReadOnly Property HasExchangeRateDateImport As Boolean

        Public ReadOnly Property HasNoExchangeRateDateImport As Boolean

        Public Sub New(HasExchangeRateDateImport As Boolean, HasNoExchangeRateDateImport As Boolean)
            _HasExchangeRateDateImport = HasExchangeRateDateImport
            _HasNoExchangeRateDateImport = HasNoExchangeRateDateImport
        End Sub

    End Structure
End Namespace
