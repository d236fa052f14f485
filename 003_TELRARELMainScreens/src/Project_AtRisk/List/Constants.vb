Namespace Project_AtRisk.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
    ''' <summary>
    ''' The GRID_ prefix ties the edit button to the grid.
    ''' </summary>
    Public Const GRID_EDITPROJECTBUTTON As String = "GRID_EDITPROJECTBUTTON"

    ''' <summary>
    ''' The security group that guards the screen (the menu option's group).
    ''' </summary>
    Public Const SCREEN_NAME As String = "Projects At Risk"

    ''' <summary>
    ''' Tab keys as Configuration names them (Constants.Tabs.GRID_Tab).
    ''' </summary>
    Public NotInheritable Class Tabs
        Public Const GRID_Tab As String = TAB_GRID
    End Class
End Module
End Namespace
