' Holds the TaxReturn.List filter, tab, grid and button keys; each button value equals its
' constant name.
Namespace TaxReturn.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    ''' <summary>
    ''' TAB_GRID and GRID both hold "Grid", so code comparing by value cannot tell them apart.
    ''' </summary>
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const ADDTAXRETURN_STARTBUTTON As String = "ADDTAXRETURN_STARTBUTTON"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    Public Const GRID_EDITTAXRETURNFILEBUTTON As String = "GRID_EDITTAXRETURNFILEBUTTON"
    Public Const GRID_EDITTAXRETURNBUTTON As String = "GRID_EDITTAXRETURNBUTTON"
End Module
End Namespace
