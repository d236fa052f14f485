' Supplies keys for an import details screen with valid and invalid import tabs, each with a grid,
' and six buttons.
Namespace ExchangeRateImport.Details

Module Constants
    Public Const TAB_EXCHANGERATE_VALIDIMPORT As String = "ExchangeRate_ValidImport"
    Public Const TAB_EXCHANGERATE_INVALIDIMPORT As String = "ExchangeRate_InvalidImport"
    ''' <summary>
    ''' Each grid key is its tab value with Grid appended.
    ''' </summary>
    Public Const EXCHANGERATE_VALIDIMPORTGRID As String = "ExchangeRate_ValidImportGrid"
    Public Const EXCHANGERATE_INVALIDIMPORTGRID As String = "ExchangeRate_InvalidImportGrid"

    Public Const COMMITIMPORTBUTTON As String = "COMMITIMPORTBUTTON"
    Public Const CANCELIMPORTBUTTON As String = "CANCELIMPORTBUTTON"
    Public Const DISCARDINVALIDROWSBUTTON As String = "DISCARDINVALIDROWSBUTTON"
    Public Const EXPORTEXCHANGERATEDATE_INVALIDIMPORTBUTTON As String = "EXPORTEXCHANGERATEDATE_INVALIDIMPORTBUTTON"
    Public Const VIEWEXCHANGERATEDATEBUTTON As String = "VIEWEXCHANGERATEDATEBUTTON"
    ''' <summary>
    ''' Only this button key has a grid prefix, the invalid grid's key in upper case.
    ''' </summary>
    Public Const EXCHANGERATE_INVALIDIMPORTGRID_VIEWERRORMESSAGEBUTTON As String = "EXCHANGERATE_INVALIDIMPORTGRID_VIEWERRORMESSAGEBUTTON"
End Module
End Namespace
