Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Screens
Namespace Base
''' <summary>
''' The main form's dock of open (non-dialog) screens, one tab per screen. Lookups by panel Id work
''' on the screen that is showing.
''' </summary>
Public Class ScreenDock : Inherits TabControl

    ''' <summary>Width of the collapsed filter column: the 30-wide expand button with its padding.</summary>
    Private Const COLLAPSED_FILTER_PANEL_WIDTH As Single = 43
    Private ReadOnly _expandedFilterWidths As New Dictionary(Of ScreenWindow, Single)

    Public Sub New()
        Me.Dock = DockStyle.Fill
        Me.Padding = New Point(12, 4)
    End Sub

#Region "Screens"
    ''' <summary>The screen that is showing, or Nothing.</summary>
    Public ReadOnly Property CurrentScreen As ScreenWindow
        Get
            If SelectedTab Is Nothing OrElse SelectedTab.Controls.Count = 0 Then Return Nothing
            Return TryCast(SelectedTab.Controls(0), ScreenWindow)
        End Get
    End Property
    Public ReadOnly Property Screens As List(Of ScreenWindow)
        Get
            Return TabPages.Cast(Of TabPage).Select(Function(t) TryCast(t.Controls(0), ScreenWindow)).Where(Function(w) w IsNot Nothing).ToList
        End Get
    End Property
    ''' <summary>While True the user cannot switch to another screen (a screen has unsaved changes).</summary>
    Public Property IsLocked As Boolean
    Private _isRemoving As Boolean

    Public Sub AddScreen(window As ScreenWindow, caption As String)
        Dim page As New TabPage(If(caption, String.Empty)) With {.Padding = New Padding(0), .UseVisualStyleBackColor = True}
        page.Controls.Add(window)
        TabPages.Add(page)
        SelectedTab = page
    End Sub
    Public Sub RemoveScreen(window As ScreenWindow)
        Dim page = TryCast(window?.Parent, TabPage)
        _expandedFilterWidths.Remove(window)
        If page IsNot Nothing Then
            ' Another page (or none) is selected before the showing page goes: Mono's TabControl
            ' fails when the selected last page is removed.
            If SelectedTab Is page Then
                Dim index As Integer = TabPages.IndexOf(page)
                _isRemoving = True
                SelectedIndex = If(TabPages.Count = 1, -1, If(index > 0, index - 1, 1))
                _isRemoving = False
            End If
            TabPages.Remove(page)
            page.Dispose()
        End If
    End Sub
    Public Sub SelectScreen(window As ScreenWindow)
        Dim page = TryCast(window?.Parent, TabPage)
        If page IsNot Nothing Then SelectedTab = page
    End Sub
    Public Function FindScreen(configurationType As Type) As ScreenWindow
        Return Screens.FirstOrDefault(Function(w) w.Configuration IsNot Nothing AndAlso w.Configuration.GetType Is configurationType)
    End Function
    Public Function FindScreen(configuration As Configuration) As ScreenWindow
        Return Screens.FirstOrDefault(Function(w) w.Configuration Is configuration)
    End Function
    Protected Overrides Sub OnSelecting(e As TabControlCancelEventArgs)
        If IsLocked AndAlso Not _isRemoving Then e.Cancel = True
        MyBase.OnSelecting(e)
    End Sub
#End Region

#Region "Panels"
    ''' <summary>The current screen's LayoutPanel with this Id, or Nothing.</summary>
    Public Function GetLayoutPanel(id As String) As LayoutPanel
        Return CurrentScreen?.ScreenPanel?.FindPanelById(id)
    End Function
    ''' <summary>
    ''' The column style that sizes the current screen's panel with this Id inside its parent
    ''' (width 0 means a collapsed filter panel), or Nothing.
    ''' </summary>
    Public Function GetColumnByLayoutPanel(id As String) As ColumnStyle
        Dim panel As LayoutPanel = GetLayoutPanel(id)
        Dim parent = TryCast(panel?.Parent, TableLayoutPanel)
        If parent Is Nothing Then Return Nothing
        Dim column As Integer = parent.GetColumn(panel)
        If column < 0 OrElse column >= parent.ColumnStyles.Count Then Return Nothing
        Return parent.ColumnStyles(column)
    End Function
    ''' <summary>
    ''' Shows either the expanded or the collapsed filter column of the current screen.
    ''' </summary>
    Friend Sub SetFilterPanelCollapsed(isCollapsed As Boolean)
        Dim window = CurrentScreen
        Dim expanded = GetColumnByLayoutPanel(Constants.View.EXPANDED_FILTER_PANEL)
        If window Is Nothing OrElse expanded Is Nothing Then Exit Sub
        Dim collapsed = GetColumnByLayoutPanel(Constants.View.COLLAPSED_FILTER_PANEL)
        ' The hidden column's panel is hidden too: under Mono a panel shrunk to nothing before it
        ' was first shown stays unpainted when its width comes back.
        Dim expandedPanel As LayoutPanel = GetLayoutPanel(Constants.View.EXPANDED_FILTER_PANEL)
        If isCollapsed Then
            If expanded.Width > 0 Then _expandedFilterWidths(window) = expanded.Width
            expanded.Width = 0
            expandedPanel.Visible = False
            If collapsed IsNot Nothing Then collapsed.Width = COLLAPSED_FILTER_PANEL_WIDTH
        Else
            If expanded.Width = 0 AndAlso _expandedFilterWidths.ContainsKey(window) Then expanded.Width = _expandedFilterWidths(window)
            expandedPanel.Visible = True
            If collapsed IsNot Nothing Then collapsed.Width = 0
        End If
    End Sub
#End Region
End Class
End Namespace
