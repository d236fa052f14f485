' Holds this selector's title text and its grid select button key.
Namespace Client.Selector

Module Constants
    Public Const SILO_TITLE As String = "Select Client Selection"
    Public Const GRID_SELECTBUTTON As String = "GRID_SELECTBUTTON"
End Module
End Namespace
