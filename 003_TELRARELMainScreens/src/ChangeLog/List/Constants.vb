' Supplies keys for a list screen's filter data, its grid tab and grid, and three buttons.
Namespace ChangeLog.List

Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    ''' <summary>
    ''' Has no GRID_ prefix, unlike the two buttons below.
    ''' </summary>
    Public Const EDITTAXRETURNBUTTON As String = "EDITTAXRETURNBUTTON"

    Public Const GRID_VIEWFILEREFBUTTON As String = "GRID_VIEWFILEREFBUTTON"
    Public Const GRID_EDITCHANGELOGBUTTON As String = "GRID_EDITCHANGELOGBUTTON"

End Module
End Namespace
