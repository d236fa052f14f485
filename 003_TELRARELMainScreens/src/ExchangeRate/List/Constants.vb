' Supplies keys for a list screen's filter data, grid tab and grid, two unprefixed buttons and one
' grid delete button.
Namespace ExchangeRate.List

Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const EDITEXCELIMPORT_EXCHANGERATEBUTTON As String = "EDITEXCELIMPORT_EXCHANGERATEBUTTON"
    Public Const VIEWEXCHANGERATEIMPORTBUTTON As String = "VIEWEXCHANGERATEIMPORTBUTTON"
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
End Module
End Namespace
