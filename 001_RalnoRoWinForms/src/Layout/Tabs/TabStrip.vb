Namespace Layout.Tabs
''' <summary>
''' The tabs of a screen: a tab dock (put into a view cell through TabDock) with one page per Tab,
''' addressed by the tabs' Names.
''' </summary>
Public Class TabStrip

    ''' <summary>The tab name list screens give their grid page.</summary>
    Public Const TABPAGE_GRIDNAME As String = "Grid"

    Private ReadOnly _tabs As List(Of Tab)
    Private ReadOnly _pages As New Dictionary(Of Tab, TabPage)
    Private ReadOnly _defaultTab As String
    Private ReadOnly _tabDock As New TabDockControl
    Private _isRaiseTabChanged As Boolean = True

    Public Event TabChanged(sender As Object, e As EventArgs)

    Public Sub New(tabs As List(Of Tab), defaultTab As String)
        _tabs = If(tabs, New List(Of Tab))
        _defaultTab = defaultTab
        For Each tab In _tabs
            tab.TabStrip = Me
            Dim page As New TabPage(If(tab.Caption, tab.Name)) With {.Name = tab.Name, .Padding = New Padding(0), .UseVisualStyleBackColor = True}
            _pages(tab) = page
            _tabDock.TabPages.Add(page)
        Next
        AddHandler _tabDock.SelectedIndexChanged, AddressOf TabDock_SelectedIndexChanged
    End Sub

#Region "Properties"
    ''' <summary>The control that shows the tabs; goes into a view cell.</summary>
    Public ReadOnly Property TabDock As Control
        Get
            Return _tabDock
        End Get
    End Property
    ''' <summary>Name of the selected tab, or Nothing.</summary>
    Public ReadOnly Property SelectedTab As String
        Get
            Return _tabDock.SelectedTab?.Name
        End Get
    End Property
#End Region

#Region "Content"
    ''' <summary>Puts a tab's content (a Panel or LayoutPanel built by the View) on its page.</summary>
    Public Sub AddTabToTabDock(tabName As String, content As Control)
        Dim page As TabPage = GetPage(tabName)
        If page Is Nothing OrElse content Is Nothing Then Exit Sub
        content.Dock = DockStyle.Fill
        page.Controls.Add(content)
    End Sub
    ''' <summary>e.g. "Team Roles (3)".</summary>
    Public Sub SetCaption(tabName As String, caption As String)
        Dim page As TabPage = GetPage(tabName)
        If page IsNot Nothing Then page.Text = caption
    End Sub
    Public Sub SuspendDrawing()
        _tabDock.SuspendLayout()
    End Sub
    Public Sub ResumeDrawing()
        _tabDock.ResumeLayout(True)
    End Sub
    ''' <summary>Ctrl+Tab and Ctrl+Shift+Tab go to the screen's SelectNext and SelectPrevious.</summary>
    Public Sub UseCustomKeyHandlers(configuration As Base.Configuration)
        _tabDock.Configuration = configuration
    End Sub
#End Region

#Region "Selection"
    Public Sub SelectTab(tabName As String)
        Dim page As TabPage = GetPage(tabName)
        If page IsNot Nothing AndAlso _tabDock.TabPages.Contains(page) Then _tabDock.SelectedTab = page
    End Sub
    ''' <summary>
    ''' Selects the default tab; with False (under any of its argument names) TabChanged is not
    ''' raised at once: a strip in a window loads the default tab's content once the screen's
    ''' refresh is done (Daily Exchange Rates import, after its invalid rows are discarded).
    ''' </summary>
    Public Sub SelectDefaultTab(Optional resetTabIndex As Boolean = True, Optional makeVisible As Boolean? = Nothing, Optional shouldSelect As Boolean? = Nothing, Optional selectIfPrevious As Boolean? = Nothing)
        Dim isRaise As Boolean = If(makeVisible, If(shouldSelect, If(selectIfPrevious, resetTabIndex)))
        _isRaiseTabChanged = isRaise
        Try
            Dim page As TabPage = GetPage(_defaultTab)
            ' As with a click, only a change of tab raises TabChanged (screens call this from their
            ' own Refresh, which TabChanged runs).
            If page IsNot Nothing AndAlso _tabDock.TabPages.Contains(page) AndAlso _tabDock.SelectedTab IsNot page Then
                _tabDock.SelectedTab = page
                If Not isRaise AndAlso _tabDock.IsHandleCreated Then _tabDock.BeginInvoke(New Action(AddressOf OnTabChanged))
            End If
        Finally
            _isRaiseTabChanged = True
        End Try
    End Sub
    Public Sub SelectNext()
        SelectStep(1)
    End Sub
    Public Sub SelectPrevious()
        SelectStep(-1)
    End Sub
    ''' <summary>Moves to the next enabled page in the given direction, wrapping round.</summary>
    Private Sub SelectStep([step] As Integer)
        Dim count As Integer = _tabDock.TabPages.Count
        If count < 2 Then Exit Sub
        Dim index As Integer = _tabDock.SelectedIndex
        For i = 1 To count - 1
            Dim candidate As Integer = ((index + [step] * i) Mod count + count) Mod count
            If _tabDock.TabPages(candidate).Enabled Then
                _tabDock.SelectedIndex = candidate
                Exit Sub
            End If
        Next
    End Sub
    Private Sub TabDock_SelectedIndexChanged(sender As Object, e As EventArgs)
        If _isRaiseTabChanged Then OnTabChanged()
    End Sub
    Private Sub OnTabChanged()
        ' Only a strip that shows in a window raises it: while a screen is still being built
        ' (Initialise selects its default tab) its content cannot load yet.
        If Settings.WFSV.IsSuppressEvents OrElse _tabDock.FindForm() Is Nothing Then Exit Sub
        RaiseEvent TabChanged(Me, EventArgs.Empty)
    End Sub
#End Region

#Region "Permissions"
    ''' <summary>
    ''' Shows or hides a tab's page (a TabControl cannot hide a page, so it is taken out and put
    ''' back in the tabs' order) and enables or disables its content.
    ''' </summary>
    Friend Sub SetTabState(tab As Tab, isVisible As Boolean, isEnabled As Boolean)
        Dim page As TabPage = Nothing
        If Not _pages.TryGetValue(tab, page) Then Exit Sub
        page.Enabled = isEnabled
        Dim isShown As Boolean = _tabDock.TabPages.Contains(page)
        If isVisible AndAlso Not isShown Then
            Dim index As Integer = _tabs.Where(Function(t) t IsNot tab AndAlso _tabs.IndexOf(t) < _tabs.IndexOf(tab) AndAlso _tabDock.TabPages.Contains(_pages(t))).Count
            ' Mono keeps the selected index when a page goes in before it, so the page shown stays
            ' the selected one only when it is selected again.
            Dim selected As TabPage = _tabDock.SelectedTab
            _tabDock.TabPages.Insert(index, page)
            If selected IsNot Nothing AndAlso _tabDock.SelectedTab IsNot selected Then
                _isRaiseTabChanged = False
                _tabDock.SelectedTab = selected
                _isRaiseTabChanged = True
            End If
        ElseIf Not isVisible AndAlso isShown Then
            ' Mono keeps the index of a removed selected page and shows no page, so the selection
            ' first moves to the first other page; the screen loads it once its refresh is done.
            Dim isSelected As Boolean = _tabDock.SelectedTab Is page AndAlso _tabDock.TabPages.Count > 1
            If isSelected Then
                _isRaiseTabChanged = False
                _tabDock.SelectedIndex = If(_tabDock.TabPages.IndexOf(page) = 0, 1, 0)
                _isRaiseTabChanged = True
            End If
            _tabDock.TabPages.Remove(page)
            If isSelected AndAlso _tabDock.IsHandleCreated Then _tabDock.BeginInvoke(New Action(AddressOf OnTabChanged))
        End If
    End Sub
    Private Function GetPage(tabName As String) As TabPage
        Dim tab As Tab = _tabs.FirstOrDefault(Function(t) String.Equals(t.Name, tabName, StringComparison.OrdinalIgnoreCase))
        If tab Is Nothing Then Return Nothing
        Return _pages(tab)
    End Function
#End Region

    ''' <summary>The tab control, passing Ctrl+Tab to the screen when it asks for it.</summary>
    Private Class TabDockControl : Inherits TabControl
        Friend Configuration As Base.Configuration
        Public Sub New()
            Me.Dock = DockStyle.Fill
        End Sub
        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
            If Configuration IsNot Nothing Then
                If keyData = (Keys.Control Or Keys.Tab) Then
                    Configuration.SelectNext()
                    Return True
                ElseIf keyData = (Keys.Control Or Keys.Shift Or Keys.Tab) Then
                    Configuration.SelectPrevious()
                    Return True
                End If
            End If
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function
    End Class
End Class
End Namespace
