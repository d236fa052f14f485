' String keys for the workflow status list screen. It defines the same filter and grid keys as the
' action list, but only a delete button.
Namespace WorkflowStatus.List
Friend Module Constants
#Region "Screen Attributes"
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
#End Region

#Region "Object Names"
    Public Const GRID As String = "Grid"
#End Region

#Region "Buttons"
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
#End Region
End Module
End Namespace
