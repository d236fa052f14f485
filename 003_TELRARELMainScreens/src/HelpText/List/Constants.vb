' Supplies the filter data, grid tab, grid and single grid edit button keys.
Namespace HelpText.List

Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const GRID_EDITHELPTEXTBUTTON As String = "GRID_EDITHELPTEXTBUTTON"
End Module
End Namespace
