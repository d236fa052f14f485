Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace Global.TELRAREL.Main
    ''' <summary>
    ''' The main window: the top and left menus of the signed-in user's options and the dock of open
    ''' screens. A menu option named Entity_Mode opens the screen TELRAREL.Main.Screens.Entity.Mode;
    ''' the few options without a mode are the window's own commands. The screens reach it as
    ''' MainForm, My.Forms.MainForm or App.MainForm.
    ''' </summary>
    Public Class MainForm
        Inherits RalnoRo.WinForms.Base.MainFormBase

#Region "Declarations"

        ''' <summary>
        ''' The namespace of the screens; an option's screen is {this}.{Entity}.{Mode}.Configuration.
        ''' </summary>
        Public Const SCREENS_NAMESPACE As String = "TELRAREL.Main.Screens"

        ''' <summary>Set by Redraw Next View; the next screen opened is built anew.</summary>
        Private _isRedrawNextView As Boolean

        ''' <summary>
        ''' The abort each screen last reported, so that the Finally blocks an abort passes through
        ''' report it once.
        ''' </summary>
        Private Shared ReadOnly _reportedAborts As New Runtime.CompilerServices.ConditionalWeakTable(Of Configuration, Object)

#End Region

        Public Sub New()
            MyBase.New()
            Text = RENNONOR.AppDisplayName
            ' The whole screen, also where no window manager maximises it.
            StartPosition = FormStartPosition.Manual
            Bounds = Screen.PrimaryScreen.WorkingArea
            WindowState = FormWindowState.Maximized
            MinimumSize = New Size(800, 600)
            AddHandler MenuOptionClicked, Sub(sender, e) OpenMenuOption(e.Name)
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            If WFSV.CurrentUser IsNot Nothing Then
                Text = $"{RENNONOR.AppDisplayName} - {WFSV.CurrentUser.DisplayName} ({WFSV.CurrentUser.UserRole})"
            End If
            CreateMenus()
        End Sub

#Region "Menus"

        ''' <summary>
        ''' Builds both menus from the signed-in user's permissions (MenuManager).
        ''' </summary>
        Public Sub CreateMenus()
            Global.TELRAREL.Main.Menu.MenuManager.CreateMenus(LeftMenu, TopMenu)
        End Sub

        ''' <summary>
        ''' The screen a menu option opens: Entity_Mode (the mode after the last underscore) is
        ''' TELRAREL.Main.Screens.Entity.Mode.Configuration. Nothing when the option names no screen,
        ''' or its screen is not part of this build.
        ''' </summary>
        Public Shared Function GetScreenConfigurationType(optionName As String) As Type
            If String.IsNullOrWhiteSpace(optionName) Then Return Nothing
            Dim modeStart As Integer = optionName.LastIndexOf("_"c)
            If modeStart <= 0 OrElse modeStart = optionName.Length - 1 Then Return Nothing
            Dim typeName As String = $"{SCREENS_NAMESPACE}.{optionName.Substring(0, modeStart)}.{optionName.Substring(modeStart + 1)}.Configuration"
            Dim configurationType As Type = GetType(MainForm).Assembly.GetType(typeName, False, True)
            If configurationType Is Nothing OrElse Not GetType(Configuration).IsAssignableFrom(configurationType) Then Return Nothing
            Return configurationType
        End Function

        ''' <summary>
        ''' The screen's own SpawnParameters, empty; TELRAREL.Main.SpawnParameters for a screen that
        ''' has none of its own.
        ''' </summary>
        Public Shared Function CreateSpawnParameters(configurationType As Type) As ISpawnParameters
            Dim spawnType As Type = configurationType.Assembly.GetType($"{configurationType.Namespace}.SpawnParameters", False, True)
            If spawnType Is Nothing OrElse Not GetType(ISpawnParameters).IsAssignableFrom(spawnType) Then Return New SpawnParameters
            Return CType(Activator.CreateInstance(spawnType), ISpawnParameters)
        End Function

        ''' <summary>
        ''' Carries out a menu option: the window's own commands, otherwise its screen, as a tab for a
        ''' List or Details and as a dialog for an Editor or Selector.
        ''' </summary>
        Public Sub OpenMenuOption(optionName As String)
            Try
                Select Case optionName
                    Case "RefreshCache"
                        RefreshCache()
                    Case "RedrawNextView"
                        _isRedrawNextView = True
                        MessageBoxHelper.ShowOK("The next screen opened will be redrawn")
                    Case "ChangePassword"
                        OpenDialog(GetType(Screens.DBUserPassword.Editor.Configuration), New Screens.DBUserPassword.Editor.SpawnParameters With {.DBUserID = WFSV.CurrentUser.UserID})
                    Case Else
                        Dim configurationType As Type = GetScreenConfigurationType(optionName)
                        If configurationType Is Nothing Then
                            MessageBoxHelper.ShowOK($"The screen for '{optionName}' is not available in this version of {RENNONOR.AppDisplayName}")
                            Exit Sub
                        End If
                        Dim spawnParameters As ISpawnParameters = CreateSpawnParameters(configurationType)
                        If configurationType.Namespace.EndsWith(".List", StringComparison.OrdinalIgnoreCase) OrElse configurationType.Namespace.EndsWith(".Details", StringComparison.OrdinalIgnoreCase) Then
                            If _isRedrawNextView Then
                                Dim existing As RalnoRo.WinForms.Layout.Screens.ScreenWindow = ScreenDock.FindScreen(configurationType)
                                If existing IsNot Nothing Then CloseScreen(existing.Configuration)
                                _isRedrawNextView = False
                            End If
                            OpenScreen(configurationType, spawnParameters, False)
                        Else
                            _isRedrawNextView = False
                            OpenDialog(configurationType, spawnParameters)
                        End If
                End Select
            Catch ex As Exception
                LogCustomMethodException(ex, NameOf(MainForm), NameOf(OpenMenuOption))
                MessageBoxHelper.ShowOK($"'{optionName}' could not be opened:{vbCrLf}{vbCrLf}{ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Refresh Cache (F5): empties every cache of the data layer and reloads the screen in front.
        ''' </summary>
        Public Sub RefreshCache()
            RENNONOR.DataLayer.ExpireAllCache()
            WFSV.LogUserActivity.Invoke("Cache Refreshed")
            ScreenDock.CurrentScreen?.Configuration?.Refresh()
        End Sub

        ''' <summary>
        ''' F5 is Refresh Cache's shortcut wherever the focus is in the main window, also where the
        ''' menu strip does not pass shortcuts of its closed submenus on. Like the menu's own Refresh
        ''' Cache, it does nothing while a screen with unsaved changes holds the menus.
        ''' </summary>
        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
            If keyData = Keys.F5 Then
                If TopMenu.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then OpenMenuOption("RefreshCache")
                Return True
            End If
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        ''' <summary>
        ''' Builds the menus again, e.g. after a save that changes what the user may see.
        ''' </summary>
        Public Shared Sub RefreshMenuItems()
            TryCast(App.MainForm, MainForm)?.CreateMenus()
        End Sub

#End Region

#Region "Screen errors"

        ''' <summary>
        ''' A screen failed: the failure goes to the error log, the user is told, and the screen or
        ''' dialog closes. Each abort is reported once, however many Finally blocks pass it on.
        ''' </summary>
        Public Shared Sub ScreenCriticalError(configuration As Configuration)
            If configuration Is Nothing OrElse Not configuration.IsAbortAndClose Then Exit Sub
            ' A screen that failed while filling its controls would leave change events off for all.
            WFSV.IsSuppressEvents = False
            Dim abort As Object = If(CObj(configuration.AbortException), configuration.AbortMessage)
            Dim reported As Object = Nothing
            If _reportedAborts.TryGetValue(configuration, reported) AndAlso Equals(reported, abort) Then Exit Sub
            _reportedAborts.Remove(configuration)
            _reportedAborts.Add(configuration, abort)

            Dim errorText As String = configuration.AbortMessage
            If Not String.IsNullOrEmpty(configuration.AbortMethodName) Then errorText = $"{configuration.AbortMethodName}: {errorText}"
            LogError(configuration.FullName, Enums.ErrorType.ScreenCriticalError, errorText, configuration.AbortException, configuration.AbortParameterText)

            If configuration.IsNotValidation Then
                MessageBoxHelper.ShowOK(If(configuration.AbortUserErrorMessage, $"An error occurred in {If(configuration.ScreenTitle, configuration.FullName)}, so it has been closed:{vbCrLf}{vbCrLf}{configuration.AbortMessage}"), True)
            End If
            App.MainForm?.CloseScreen(configuration)
        End Sub

        ''' <summary>
        ''' A save that failed other than by validation; the caller shows the message.
        ''' </summary>
        Public Shared Sub LogScreenProcResultError(result As ProcResult, Optional sourceFile As String = Nothing, Optional methodName As String = Nothing)
            If result Is Nothing Then Exit Sub
            LogError(If(methodName, result.ProcName), Enums.ErrorType.ScreenProcResultError, result.ExtendedErrorMessage, Nothing, sourceFile)
        End Sub

        ''' <summary>
        ''' An exception a screen's custom method caught; the caller shows the message.
        ''' </summary>
        Public Shared Sub LogCustomMethodException(ex As Exception, Optional sourceFile As String = Nothing, Optional methodName As String = Nothing)
            If ex Is Nothing Then Exit Sub
            LogError(If(methodName, ex.TargetSite?.Name), Enums.ErrorType.CustomMethodException, ex.Message, ex, sourceFile)
        End Sub

        ''' <summary>
        ''' Something a screen found wrong while running, without an exception.
        ''' </summary>
        Public Shared Sub LogScreenRuntimeError(message As String)
            LogError("Screen Runtime Error", Enums.ErrorType.ScreenRuntimeError, message, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Writes to the error log; a failure to log is only traced, so that it never hides the
        ''' error being reported.
        ''' </summary>
        Private Shared Sub LogError(eventName As String, errorType As Enums.ErrorType, errorText As String, ex As Exception, parameterText As String)
            Try
                GeneralHelpers.LogError(eventName, errorType, Nothing, errorText, Nothing, ex, Nothing, Nothing, Nothing, parameterText, SignIn.UserName, Nothing, Nothing, Nothing)
            Catch logEx As Exception
                Trace.WriteLine($"{eventName}: {errorText}{vbCrLf}{ex}{vbCrLf}Logging failed: {logEx}")
            End Try
        End Sub

        Public Overrides Sub LogHandledWindowsException(source As String, message As String, controlName As String, ex As Exception)
            MyBase.LogHandledWindowsException(source, message, controlName, ex)
            LogError(source, Enums.ErrorType.WindowsMethodException, If(String.IsNullOrEmpty(controlName), message, $"{controlName}: {message}"), ex, Nothing)
        End Sub

#End Region

    End Class
End Namespace
