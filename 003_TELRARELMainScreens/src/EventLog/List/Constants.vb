' Supplies keys for a list screen's filter data, grid tab and grid, an edit button and two
' DBSCHEDULEJOB buttons.
Namespace EventLog.List

Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const GRID_EDITEVENTLOGBUTTON As String = "GRID_EDITEVENTLOGBUTTON"

    ''' <summary>
    ''' Both start with GRID_DBSCHEDULEJOB_, so the grid prefix comes before the second qualifier.
    ''' </summary>
    Public Const GRID_DBSCHEDULEJOB_RESETBUTTON As String = "GRID_DBSCHEDULEJOB_RESETBUTTON"
    Public Const GRID_DBSCHEDULEJOB_CLEARBLOCKEDUNTILDATETIMEBUTTON As String = "GRID_DBSCHEDULEJOB_CLEARBLOCKEDUNTILDATETIMEBUTTON"
End Module
End Namespace
