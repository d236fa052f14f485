' Keys for a list screen: a filter data key, the grid tab, the grid, and its add and edit buttons.
Namespace TeamLeaveBlackout.List

Module Constants 'Global to the Form

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    ''' <summary>
    ''' Same "Grid" text as TAB_GRID.
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const ADDTEAMLEAVEBLACKOUTBUTTON As String = "ADDTEAMLEAVEBLACKOUTBUTTON"
    Public Const GRID_EDITTEAMLEAVEBLACKOUTBUTTON As String = "GRID_EDITTEAMLEAVEBLACKOUTBUTTON"

End Module
End Namespace
