' Supplies keys for a list screen's filter data, grid tab and grid, two unprefixed import buttons
' and one grid delete button.
Namespace ExchangeRateDate.List

Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const EDITCSVIMPORT_EXCHANGERATEDATEBUTTON As String = "EDITCSVIMPORT_EXCHANGERATEDATEBUTTON"
    Public Const VIEWEXCHANGERATEDATEIMPORTBUTTON As String = "VIEWEXCHANGERATEDATEIMPORTBUTTON"
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
End Module
End Namespace
