' Keys for one grid tab, its grid, an add button and a grid-row edit button.
Namespace RemoteServer.List
Module Constants
    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
    Public Const ADDREMOTESERVERBUTTON As String = "ADDREMOTESERVERBUTTON"
    Public Const GRID_EDITREMOTESERVERBUTTON As String = "GRID_EDITREMOTESERVERBUTTON"
End Module
End Namespace
