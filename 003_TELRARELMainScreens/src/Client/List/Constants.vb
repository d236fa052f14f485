' Supplies keys for a list screen: filter data, the grid tab and grid, two unprefixed buttons and
' eight GRID_ buttons.
Namespace Client.List

Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    ''' <summary>
    ''' Same value as TAB_GRID, so both keys are the string Grid.
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const ADDCLIENTBUTTON As String = "ADDCLIENTBUTTON"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    ''' <summary>
    ''' Each value repeats its constant's name, so keeping the two identical preserves the pattern
    ''' the other keys follow.
    ''' </summary>
    Public Const GRID_EDITCLIENTBUTTON As String = "GRID_EDITCLIENTBUTTON"
    Public Const GRID_VIEWTAXRETURNBUTTON As String = "GRID_VIEWTAXRETURNBUTTON"
    Public Const GRID_VIEWPROJECTBUTTON As String = "GRID_VIEWPROJECTBUTTON"
    Public Const GRID_VIEWLEGACYPROJECTBUTTON As String = "GRID_VIEWLEGACYPROJECTBUTTON"
    Public Const GRID_EMAILVERIFYREQUESTBUTTON As String = "GRID_EMAILVERIFYREQUESTBUTTON"
    Public Const GRID_DBUSER_ISVERIFIEDBUTTON As String = "GRID_DBUSER_ISVERIFIEDBUTTON"
    Public Const GRID_RESETPASSWORDBUTTON As String = "GRID_RESETPASSWORDBUTTON"
    Public Const GRID_RESENDTWOFACTORSETUPEMAILBUTTON As String = "GRID_RESENDTWOFACTORSETUPEMAILBUTTON"
End Module
End Namespace
