' Supplies keys for an import details screen with a valid-import tab and an invalid-import tab,
' each with its own grid, and the screen's buttons.
Namespace ExchangeRateDateImport.Details

Module Constants
    Public Const TAB_EXCHANGERATEDATE_VALIDIMPORT As String = "ExchangeRateDate_ValidImport"
    Public Const TAB_EXCHANGERATEDATE_INVALIDIMPORT As String = "ExchangeRateDate_InvalidImport"
    ''' <summary>
    ''' Each grid key is its tab value with Grid appended.
    ''' </summary>
    Public Const EXCHANGERATEDATE_VALIDIMPORTGRID As String = "ExchangeRateDate_ValidImportGrid"
    Public Const EXCHANGERATEDATE_INVALIDIMPORTGRID As String = "ExchangeRateDate_InvalidImportGrid"

    Public Const COMMITIMPORTBUTTON As String = "COMMITIMPORTBUTTON"
    Public Const CANCELIMPORTBUTTON As String = "CANCELIMPORTBUTTON"
    Public Const DISCARDINVALIDROWSBUTTON As String = "DISCARDINVALIDROWSBUTTON"
    Public Const EXPORTEXCHANGERATEDATE_INVALIDIMPORTBUTTON As String = "EXPORTEXCHANGERATEDATE_INVALIDIMPORTBUTTON"
    Public Const VIEWEXCHANGERATEDATEBUTTON As String = "VIEWEXCHANGERATEDATEBUTTON"
    ''' <summary>
    ''' This is the only button key with a grid prefix, the invalid grid's key in upper case.
    ''' </summary>
    Public Const EXCHANGERATEDATE_INVALIDIMPORTGRID_VIEWERRORMESSAGEBUTTON As String = "EXCHANGERATEDATE_INVALIDIMPORTGRID_VIEWERRORMESSAGEBUTTON"
End Module
End Namespace
