' Supplies keys for a list screen's filter data, grid tab and grid, two unprefixed buttons and
' five GRID_ buttons.
Namespace ClientPrice.List

Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    ''' <summary>
    ''' These are the only two button keys here without the GRID_ prefix.
    ''' </summary>
    Public Const ADDCLIENTPRICEBUTTON As String = "ADDCLIENTPRICEBUTTON"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    Public Const GRID_EDITCLIENTPRICEBUTTON As String = "GRID_EDITCLIENTPRICEBUTTON"
    Public Const GRID_VIEWENGAGEMENTLETTERBUTTON As String = "GRID_VIEWENGAGEMENTLETTERBUTTON"
    Public Const GRID_EDITCLIENTBUTTON As String = "GRID_EDITCLIENTBUTTON"
    Public Const GRID_VIEWPROJECTBUTTON As String = "GRID_VIEWPROJECTBUTTON"
    Public Const GRID_VIEWPREVYEARPROJECTBUTTON As String = "GRID_VIEWPREVYEARPROJECTBUTTON"
End Module
End Namespace
