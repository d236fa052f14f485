Namespace Constants
''' <summary>
''' Ids of the standard layout panels that each screen's View gives its ViewColumns and ViewRows,
''' found again with LayoutPanel.FindPanelById and ScreenDock.GetLayoutPanel.
''' </summary>
Public NotInheritable Class View
    Public Const SCREEN_PANEL As String = "SCREEN_PANEL"
    Public Const HEADER_PANEL As String = "HEADER_PANEL"
    Public Const FILTER_PANEL As String = "FILTER_PANEL"
    Public Const EXPANDED_FILTER_PANEL As String = "EXPANDED_FILTER_PANEL"
    Public Const COLLAPSED_FILTER_PANEL As String = "COLLAPSED_FILTER_PANEL"
    Public Const CONTENT_PANEL As String = "CONTENT_PANEL"
    Private Sub New()
    End Sub
End Class
End Namespace
