' Immutable value holding four flags about which imported exchange-rate rows are missing, all
' fixed at construction.
Namespace ExchangeRateImport.Details
Public Structure State

    Public ReadOnly Property HasNoExchangeRateImport As Boolean
    Public ReadOnly Property HasNoInvalidImport As Boolean
    Public ReadOnly Property HasNoValidImport As Boolean

    Public ReadOnly Property HasNoValidImportOrInvalidImport As Boolean


    Public Sub New(ByVal HasNoExchangeRateImport As Boolean, ByVal HasNoInvalidImport As Boolean, ByVal HasNoValidImport As Boolean, ByVal HasNoValidImportOrInvalidImport As Boolean)


        Me.HasNoExchangeRateImport = HasNoExchangeRateImport
        Me.HasNoInvalidImport = HasNoInvalidImport
        Me.HasNoValidImport = HasNoValidImport

        ' This combined flag is stored as given rather than derived from the other two, so callers
        ' must pass a consistent value.
        Me.HasNoValidImportOrInvalidImport = HasNoValidImportOrInvalidImport


    End Sub

End Structure
End Namespace
