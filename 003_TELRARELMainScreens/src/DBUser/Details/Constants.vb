' Supplies keys for a details screen's Main tab, two more tabs with their grids, and the buttons
' on the screen and on those grids.
Namespace DBUser.Details

Module Constants
    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_DBUSERTEAMROLE As String = "DBUserTeamRole"
    Public Const TAB_TEAMLEAVEALLOWANCE As String = "TeamLeaveAllowance"
    ''' <summary>
    ''' Each grid key is its tab value with Grid appended, so DBUserTeamRole gives
    ''' DBUserTeamRoleGrid.
    ''' </summary>
    Public Const DBUSERTEAMROLEGRID As String = "DBUserTeamRoleGrid"
    Public Const TEAMLEAVEALLOWANCEGRID As String = "TeamLeaveAllowanceGrid"

    Public Const DELETEBUTTON As String = "DELETEBUTTON"
    Public Const DBUSERTEAMROLEGRID_DELETEBUTTON As String = "DBUSERTEAMROLEGRID_DELETEBUTTON"
    Public Const TEAMLEAVEALLOWANCEGRID_VIEWTEAMLEAVEBUTTON As String = "TEAMLEAVEALLOWANCEGRID_VIEWTEAMLEAVEBUTTON"
    Public Const TEAMLEAVEALLOWANCEGRID_VIEWTEAMHOLIDAYBUTTON As String = "TEAMLEAVEALLOWANCEGRID_VIEWTEAMHOLIDAYBUTTON"
End Module
End Namespace
