' Keys for filter data, one grid tab, its grid and three grid-row buttons.
Namespace ProjectQuality.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
    Public Const GRID_EDITPROJECTBUTTON As String = "GRID_EDITPROJECTBUTTON"
    ''' <summary>
    ''' The set and undo buttons differ only by UNDO, in both name and value.
    ''' </summary>
    Public Const GRID_PROJECTQUALITY_NOTREQUIREDBUTTON As String = "GRID_PROJECTQUALITY_NOTREQUIREDBUTTON"
    Public Const GRID_UNDOPROJECTQUALITY_NOTREQUIREDBUTTON As String = "GRID_UNDOPROJECTQUALITY_NOTREQUIREDBUTTON"
End Module
End Namespace
