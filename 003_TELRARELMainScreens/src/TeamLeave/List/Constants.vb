' Keys for a list screen: a filter data key, the grid tab, the grid, an add button and four
' GRID_-prefixed row buttons for editing, approval, unapproval and user editing.
Namespace TeamLeave.List

Module Constants 'Global to the Form

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    ''' <summary>
    ''' Shares the text "Grid" with TAB_GRID, so a lookup by value cannot tell them apart.
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const ADDTEAMLEAVEBUTTON As String = "ADDTEAMLEAVEBUTTON"
    Public Const GRID_EDITTEAMLEAVEBUTTON As String = "GRID_EDITTEAMLEAVEBUTTON"
    Public Const GRID_EDITTEAMLEAVE_APPROVALBUTTON As String = "GRID_EDITTEAMLEAVE_APPROVALBUTTON"
    Public Const GRID_TEAMLEAVE_UNAPPROVEBUTTON As String = "GRID_TEAMLEAVE_UNAPPROVEBUTTON"
    Public Const GRID_EDITDBUSERBUTTON As String = "GRID_EDITDBUSERBUTTON"

End Module
End Namespace
