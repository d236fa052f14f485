' Holds the grid tab and grid keys, and both values are Grid.
Namespace Currency.List

Module Constants
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"
End Module
End Namespace
