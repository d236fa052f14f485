' Defines the grid tab key and the grid key, both the string Grid.
Namespace Country.List

Module Constants
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"
End Module
End Namespace
