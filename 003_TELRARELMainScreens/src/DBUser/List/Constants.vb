' Supplies keys for a list screen's filter data, grid tab and grid, three unprefixed buttons and
' three GRID_ buttons.
Namespace DBUser.List

Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const ADDDBUSERBUTTON As String = "ADDDBUSERBUTTON"
    ''' <summary>
    ''' Although it starts DBUSER_, this key matches no grid key here; the only grid key is GRID.
    ''' </summary>
    Public Const DBUSER_PASSWORDRESETREQUIREDALLBUTTON As String = "DBUSER_PASSWORDRESETREQUIREDALLBUTTON"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    Public Const GRID_EDITDBUSERBUTTON As String = "GRID_EDITDBUSERBUTTON"
    Public Const GRID_RESETPASSWORDBUTTON As String = "GRID_RESETPASSWORDBUTTON"
    Public Const GRID_RESENDTWOFACTORSETUPEMAILBUTTON As String = "GRID_RESENDTWOFACTORSETUPEMAILBUTTON"
End Module
End Namespace
