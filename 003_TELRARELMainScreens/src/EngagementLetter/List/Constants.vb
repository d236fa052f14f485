' Supplies keys for a list screen's filter data, grid tab and grid, and eleven GRID_ buttons, two
' of which have a matching UNDO key.
Namespace EngagementLetter.List

Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const GRID_EDITCLIENTBUTTON As String = "GRID_EDITCLIENTBUTTON"
    Public Const GRID_VIEWCLIENTPRICEBUTTON As String = "GRID_VIEWCLIENTPRICEBUTTON"
    Public Const GRID_EDITENGAGEMENTLETTERBUTTON As String = "GRID_EDITENGAGEMENTLETTERBUTTON"
    ''' <summary>
    ''' READYTOSEND and NOTREQUIRED each have a matching key with UNDO inserted after GRID_.
    ''' </summary>
    Public Const GRID_READYTOSENDBUTTON As String = "GRID_READYTOSENDBUTTON"
    Public Const GRID_UNDOREADYTOSENDBUTTON As String = "GRID_UNDOREADYTOSENDBUTTON"
    Public Const GRID_NOTREQUIREDBUTTON As String = "GRID_NOTREQUIREDBUTTON"
    Public Const GRID_UNDONOTREQUIREDBUTTON As String = "GRID_UNDONOTREQUIREDBUTTON"
    Public Const GRID_EMAILENGAGEMENTLETTERBUTTON As String = "GRID_EMAILENGAGEMENTLETTERBUTTON"
    ''' <summary>
    ''' ACCEPTED and DECLINED have no UNDO counterpart among these keys.
    ''' </summary>
    Public Const GRID_ACCEPTEDBUTTON As String = "GRID_ACCEPTEDBUTTON"
    Public Const GRID_DECLINEDBUTTON As String = "GRID_DECLINEDBUTTON"
    Public Const GRID_RESENDENGAGEMENTLETTERTERMSBUTTON As String = "GRID_RESENDENGAGEMENTLETTERTERMSBUTTON"
End Module
End Namespace
