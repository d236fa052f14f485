Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Namespace Base
''' <summary>
''' Base of the main program's window: the top and left menus, and the dock of open screens. It
''' opens screens as modal dialogs (OpenDialog) or as tabs in the dock (OpenScreen). The main
''' program sets App.MainForm to its instance and opens the screen named by MenuOptionClicked.
''' </summary>
Public MustInherit Class MainFormBase : Inherits BaseForm

    Private ReadOnly _openDialogs As New List(Of DialogForm)
    Private _isModal As Boolean
    ''' <summary>The screen that was showing when IsModal became True: the one with the unsaved changes.</summary>
    Private _modalScreen As ScreenWindow

    ''' <summary>A menu option was chosen; e.Name is the option's Name (the screen key).</summary>
    Public Event MenuOptionClicked(sender As Object, e As Menu.MenuOptionClickedEventArgs)

    Public Sub New()
        ScreenDock = New ScreenDock
        LeftMenu = New Menu.LeftMenu With {.Dock = DockStyle.Left}
        TopMenu = New Menu.TopMenu With {.Dock = DockStyle.Top}
        ' Fill first, so that the docked menus take their edges before the dock fills the rest.
        Me.Controls.Add(ScreenDock)
        Me.Controls.Add(LeftMenu)
        Me.Controls.Add(TopMenu)
        Me.MainMenuStrip = TopMenu.MenuStrip
        AddHandler LeftMenu.MenuOptionClicked, AddressOf Menu_MenuOptionClicked
        AddHandler TopMenu.MenuOptionClicked, AddressOf Menu_MenuOptionClicked
        ' Applied once, so the lock a screen with unsaved changes puts on the menus shows on them.
        LeftMenu.ControlPermissions.ApplyPermissionType()
        TopMenu.ControlPermissions.ApplyPermissionType()
    End Sub

#Region "Parts"
    Public ReadOnly Property ScreenDock As ScreenDock
    Public ReadOnly Property LeftMenu As Menu.LeftMenu
    Public ReadOnly Property TopMenu As Menu.TopMenu
    ''' <summary>The icon of dialogs; the main form's own icon unless the program gives another.</summary>
    Public Overridable ReadOnly Property DialogIcon As Icon
        Get
            Return Me.Icon
        End Get
    End Property
    ''' <summary>The window that is active: the last dialog opened, otherwise the main form.</summary>
    Public ReadOnly Property CurrentForm As Form
        Get
            If _openDialogs.Count > 0 Then Return _openDialogs(_openDialogs.Count - 1)
            Return Me
        End Get
    End Property
    ''' <summary>True while the current screen has unsaved changes; the user then stays on it.</summary>
    Public Property IsModal As Boolean
        Get
            Return _isModal
        End Get
        Set(value As Boolean)
            If value AndAlso Not _isModal Then _modalScreen = ScreenDock.CurrentScreen
            _isModal = value
            ScreenDock.IsLocked = value
        End Set
    End Property
#End Region

#Region "Screens"
    ''' <summary>
    ''' Opens a screen as a modal dialog and returns how it closed. A screen that aborts while
    ''' loading (or is denied) is not shown and gives Cancel.
    ''' </summary>
    Public Function OpenDialog(configurationType As Type, spawnParameters As ISpawnParameters) As ScreenResult
        Dim result As New ScreenResult
        Dim cfg As Configuration = CreateConfiguration(configurationType, spawnParameters)
        If Not cfg.IsAbortAndClose Then
            Dim dialog As New DialogForm(cfg.DialogWidth, cfg.DialogHeight) With {.Configuration = cfg}
            Try
                cfg.DialogForm = dialog
                dialog.ScreenPanel = cfg.GetScreenView()
                If dialog.ScreenPanel IsNot Nothing Then dialog.Controls.Add(dialog.ScreenPanel)
                dialog.FitToView()
                cfg.ApplyInitialPermissions()
                cfg.ShowScreen()
                If Not cfg.IsAbortAndClose Then
                    Dim owner As Form = CurrentForm
                    _openDialogs.Add(dialog)
                    Settings.WFSV.LogUserActivity.Invoke(String.Format("{0} Dialog Opened", cfg.FullName))
                    result.Result = If(owner.Visible, dialog.ShowDialog(owner), dialog.ShowDialog())
                End If
            Finally
                _openDialogs.Remove(dialog)
                dialog.Dispose()
            End Try
            ' Under Mono the keyboard is nowhere once a dialog closes, and a click gives it to no
            ' control its container holds active already: the active control below takes it back.
            Dim active As Control = CurrentForm
            Do While TryCast(active, ContainerControl)?.ActiveControl IsNot Nothing
                active = CType(active, ContainerControl).ActiveControl
            Loop
            active.Focus()
        End If
        ShowAccessDenied(cfg)
        result.HasRowVersionValidation = cfg.HasRowVersionValidation
        result.Fields = cfg.Fields
        Return result
    End Function
    ''' <summary>
    ''' Opens a screen as a tab in the screen dock. Unless multiple instances are allowed, a screen
    ''' of the same type that is already open with the same spawn parameters (the same record) is
    ''' shown instead, refreshed (as a new one would load) unless it holds unsaved changes, which a
    ''' refresh would reload away; one open for another record stays, and the new one opens beside it.
    ''' </summary>
    Public Sub OpenScreen(configurationType As Type, spawnParameters As ISpawnParameters, Optional allowMultipleInstances As Boolean = True)
        If Not allowMultipleInstances Then
            Dim existing As ScreenWindow = ScreenDock.Screens.FirstOrDefault(Function(w) w.Configuration IsNot Nothing AndAlso w.Configuration.GetType Is configurationType AndAlso IsSameSpawn(w.SpawnParameters, spawnParameters))
            If existing IsNot Nothing Then
                ScreenDock.SelectScreen(existing)
                If Not (IsModal AndAlso existing Is _modalScreen) Then existing.Configuration.Refresh()
                Exit Sub
            End If
        End If

        Dim cfg As Configuration = CreateConfiguration(configurationType, spawnParameters)
        If cfg.IsAbortAndClose Then
            ShowAccessDenied(cfg)
            Exit Sub
        End If
        Dim window As New ScreenWindow(cfg, cfg.GetScreenView()) With {.SpawnParameters = spawnParameters}
        cfg.ScreenWindow = window
        ScreenDock.AddScreen(window, If(cfg.ScreenTitle, cfg.FullName))
        cfg.ApplyInitialPermissions()
        cfg.ShowScreen()
        If cfg.IsAbortAndClose Then
            CloseScreen(cfg)
        Else
            Settings.WFSV.LogUserActivity.Invoke(String.Format("{0} Screen Opened", cfg.FullName))
            cfg.SelectInitialControl()
            cfg.PostShowScreen()
        End If
    End Sub
    ''' <summary>Closes a docked screen (after cancel or delete), or the dialog that shows it.</summary>
    Public Sub CloseScreen(configuration As Configuration)
        If configuration Is Nothing Then Exit Sub
        If configuration.DialogForm IsNot Nothing AndAlso _openDialogs.Contains(configuration.DialogForm) Then
            configuration.DialogForm.Close()
            Exit Sub
        End If
        Dim window As ScreenWindow = ScreenDock.FindScreen(configuration)
        If window Is Nothing Then Exit Sub
        If window Is ScreenDock.CurrentScreen AndAlso IsModal Then
            ' Closed with its changes unsaved (Ctrl+W): the lock it put on the other screens and
            ' the menus goes with it.
            SetNonActiveWindows(PermissionType.Enabled)
            LeftMenu.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            TopMenu.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        End If
        If window Is ScreenDock.CurrentScreen Then IsModal = False
        ScreenDock.RemoveScreen(window)
        Settings.WFSV.LogUserActivity.Invoke(String.Format("{0} Screen Closed", configuration.FullName))
        configuration.ScreenClosed()
    End Sub
    ''' <summary>Called by DialogForm when it closes.</summary>
    Public Sub DeregisterOpenDialog()
        If _openDialogs.Count > 0 Then _openDialogs.RemoveAt(_openDialogs.Count - 1)
    End Sub
    ''' <summary>
    ''' While a screen has unsaved changes (a permission other than full access) the other screens
    ''' cannot be reached.
    ''' </summary>
    Public Sub SetNonActiveWindows(permissionType As PermissionType)
        Dim isLocked As Boolean = permissionType <> PermissionType.Enabled AndAlso permissionType <> PermissionType.None
        ScreenDock.IsLocked = isLocked
        For Each window In ScreenDock.Screens
            If window IsNot ScreenDock.CurrentScreen Then window.Enabled = Not isLocked
        Next
    End Sub
    Public Sub CollapseFilterPanel(isContentShowing As Boolean)
        ' Nothing would show in place of the filters while there is no content.
        If Not isContentShowing Then Exit Sub
        ScreenDock.SetFilterPanelCollapsed(True)
    End Sub
    Public Sub ExpandFilterPanel(isContentShowing As Boolean)
        ScreenDock.SetFilterPanelCollapsed(False)
    End Sub

    ''' <summary>True when both are Nothing, or of one type with equal public property values.</summary>
    Private Shared Function IsSameSpawn(opened As ISpawnParameters, wanted As ISpawnParameters) As Boolean
        If opened Is Nothing OrElse wanted Is Nothing Then Return opened Is wanted
        If opened.GetType IsNot wanted.GetType Then Return False
        Return opened.GetType.GetProperties.Where(Function(p) p.CanRead AndAlso p.GetIndexParameters.Length = 0).
            All(Function(p) Equals(p.GetValue(opened), p.GetValue(wanted)))
    End Function
    Private Function CreateConfiguration(configurationType As Type, spawnParameters As ISpawnParameters) As Configuration
        Dim cfg = CType(Activator.CreateInstance(configurationType), Configuration)
        cfg.Initialise(spawnParameters)
        Return cfg
    End Function
    Private Sub ShowAccessDenied(cfg As Configuration)
        If cfg.IsAccessDenied Then Helpers.MessageBoxHelper.ShowOK(cfg.AccessDeniedMessage)
    End Sub
#End Region

#Region "Logging"
    ''' <summary>
    ''' Logs an exception that was handled (the caller shows its own message). The main program
    ''' may log it further.
    ''' </summary>
    Public Overridable Sub LogHandledWindowsException(source As String, message As String, controlName As String, ex As Exception)
        Settings.WFSV.LogUserActivity.Invoke(String.Format("Handled exception in {0}{1}{2}: {3}", source, If(String.IsNullOrEmpty(controlName), "", " (" & controlName & ")"), If(String.IsNullOrEmpty(message), "", " " & message), ex?.ToString))
    End Sub
#End Region

#Region "Menus"
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If TopMenu.ProcessSectionShortcut(keyData) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
    Private Sub Menu_MenuOptionClicked(sender As Object, e As Menu.MenuOptionClickedEventArgs)
        Settings.WFSV.LogUserActivity.Invoke(String.Format("Menu {0} Clicked", e.Name))
        RaiseEvent MenuOptionClicked(sender, e)
    End Sub
#End Region
End Class
End Namespace
