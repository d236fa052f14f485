' Keys for a list screen's grid tab, its grid, an add button and three GRID_-prefixed row buttons
' for download, view and edit.
Namespace TemplateFile.List

Module Constants 'Global to the Form

    Public Const TAB_GRID As String = "Grid"

    ''' <summary>
    ''' Same "Grid" text as TAB_GRID.
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const ADDTEMPLATEFILEBUTTON As String = "ADDTEMPLATEFILEBUTTON"
    Public Const GRID_DOWNLOADFILEBUTTON As String = "GRID_DOWNLOADFILEBUTTON"
    Public Const GRID_VIEWFILEBUTTON As String = "GRID_VIEWFILEBUTTON"
    Public Const GRID_EDITTEMPLATEFILEBUTTON As String = "GRID_EDITTEMPLATEFILEBUTTON"

End Module
End Namespace
