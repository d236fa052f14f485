Namespace Project_AtRisk.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
    ''' <summary>
    ''' The GRID_ prefix ties the edit button to the grid.
    ''' </summary>
    Public Const GRID_EDITPROJECTBUTTON As String = "GRID_EDITPROJECTBUTTON"
End Module
End Namespace
