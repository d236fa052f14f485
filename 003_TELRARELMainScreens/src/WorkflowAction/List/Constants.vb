' String keys for the workflow action list screen: a filter attribute, the grid tab and grid
' object, and three button identifiers.
Namespace WorkflowAction.List
Friend Module Constants
#Region "Screen Attributes"
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
#End Region

#Region "Object Names"
    ''' <summary>
    ''' Holds the same text as TAB_GRID, so the two compare equal.
    ''' </summary>
    Public Const GRID As String = "Grid"
#End Region

#Region "Buttons"
    Public Const WORKFLOWACTION_REFRESHBUTTON As String = "WORKFLOWACTION_REFRESHBUTTON"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
#End Region
End Module
End Namespace
