' Holds the TaxReturnTypeCaption.List filter, tab, grid and button keys, with button values equal
' to their names.
Namespace TaxReturnTypeCaption.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    ''' <summary>
    ''' Shares the value "Grid" with GRID, so the two are indistinguishable when compared by value.
    ''' </summary>
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    Public Const GRID_EDITHELPTEXTBUTTON As String = "GRID_EDITHELPTEXTBUTTON"
    Public Const GRID_EDITTAXRETURNTYPECAPTIONBUTTON As String = "GRID_EDITTAXRETURNTYPECAPTIONBUTTON"
End Module
End Namespace
