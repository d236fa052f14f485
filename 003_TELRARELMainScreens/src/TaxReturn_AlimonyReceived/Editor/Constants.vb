' Defines TAB_MAIN, GRID and one add and one edit button key; button values repeat their own
' constant names.
Namespace TaxReturn_AlimonyReceived.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const GRID As String = "Grid"
    Public Const MAIN_ADDTAXALIMONY_RECEIVEDBUTTON As String = "MAIN_ADDTAXALIMONY_RECEIVEDBUTTON"
    Public Const GRID_EDITTAXALIMONY_RECEIVEDBUTTON As String = "GRID_EDITTAXALIMONY_RECEIVEDBUTTON"
End Module
End Namespace
