' Holds the TaxReturn.Selector title text, which contains spaces, and one button key.
Namespace TaxReturn.Selector
Module Constants
    Public Const SILO_TITLE As String = "TDO Submission Selection"

    Public Const GRID_SELECTBUTTON As String = "GRID_SELECTBUTTON"
End Module
End Namespace
