' String keys naming one grid tab, its grid and a grid-row edit button.
Namespace Office.List
Module Constants
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const GRID_EDITOFFICEBUTTON As String = "GRID_EDITOFFICEBUTTON"
End Module
End Namespace
