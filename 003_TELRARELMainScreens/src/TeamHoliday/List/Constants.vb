' Keys for a list screen: a filter data key, the grid tab, the grid, and its add and edit buttons.
Namespace TeamHoliday.List

Module Constants 'Global to the Form

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    ''' <summary>
    ''' Same value as TAB_GRID.
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const ADDTEAMHOLIDAYBUTTON As String = "ADDTEAMHOLIDAYBUTTON"
    Public Const GRID_EDITTEAMHOLIDAYBUTTON As String = "GRID_EDITTEAMHOLIDAYBUTTON"

End Module
End Namespace
