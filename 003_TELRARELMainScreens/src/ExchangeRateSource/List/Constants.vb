' Defines the grid tab, grid and grid delete button keys.
Namespace ExchangeRateSource.List

Module Constants
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
End Module
End Namespace
