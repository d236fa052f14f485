Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace Global.TELRAREL.Main
    ''' <summary>
    ''' The program's start: settings, the data layer, sign-in, then the main window. A class rather
    ''' than a module, so that Main does not hide the namespace TELRAREL.Main from the screens.
    ''' </summary>
    Public NotInheritable Class Program
        <STAThread>
        Public Shared Sub Main()
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)
            Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
            AddHandler Application.ThreadException, Sub(sender, e) HandleUnexpectedException(e.Exception)

            Initialise()

            ' The main window exists before sign-in, because the login dialogs open through it; it is
            ' shown only once somebody has signed in.
            Dim form As MainForm = Screens.My.MyProject.Forms.MainForm
            App.MainForm = form

            Dim loginScreen As Type = GetType(Screens.Login_Instance.Editor.Configuration)
            Dim spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters = New Screens.Login_Instance.Editor.SpawnParameters
            If Screens.My.Settings.IsFullLogin Then
                loginScreen = GetType(Screens.Login_Full.Editor.Configuration)
                spawnParameters = New Screens.Login_Full.Editor.SpawnParameters With {
                    .Server = Screens.My.Settings.DBServer,
                    .Database = Screens.My.Settings.DBDatabase}
            Else
                ' Login_Full asks for the database itself; Login_Instance uses the one in the
                ' settings.
                Dim connectionError As String = SignIn.OpenDataLayer(Screens.My.Settings.DBServer, Screens.My.Settings.DBDatabase, Screens.My.Settings.DBUserName, Screens.My.Settings.DBPassword)
                If connectionError IsNot Nothing Then
                    MessageBoxHelper.ShowOK($"{RENNONOR.AppDisplayName} could not connect to its database:{vbCrLf}{vbCrLf}{connectionError}")
                    Exit Sub
                End If
            End If

            Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = form.OpenDialog(loginScreen, spawnParameters)
            If result Is Nothing OrElse result.Result <> DialogResult.OK OrElse WFSV.CurrentUser Is Nothing Then Exit Sub

            Application.Run(form)
        End Sub

        ''' <summary>
        ''' Sets the shared values of the data layer (RENNONOR) and of the framework (WFSV) and hands
        ''' them the main program's hour-glass, error and logging delegates.
        ''' </summary>
        Public Shared Sub Initialise()
            CustomSV.InitialiseRENNONOR()
            RENNONOR.IsMain = True
            RENNONOR.AppInstance = Enums.DBAppInstance.TELRAREL
            RENNONOR.AssemblyName = GetType(Program).Assembly.GetName().Name
            RENNONOR.ShowDALHourGlass = AddressOf MousePointerHelper.ShowDALHourGlass
            RENNONOR.HideDALHourGlass = AddressOf MousePointerHelper.HideDALHourGlass
            RENNONOR.ShowProcessHourGlass = AddressOf MousePointerHelper.ShowProcessHourGlass
            RENNONOR.HideProcessHourGlass = AddressOf MousePointerHelper.HideProcessHourGlass
            RENNONOR.ShowEmailHourGlass = AddressOf MousePointerHelper.ShowEmailHourGlass
            RENNONOR.HideEmailHourGlass = AddressOf MousePointerHelper.HideEmailHourGlass
            RENNONOR.HandleError = Sub(errorMessage As String) MessageBoxHelper.ShowOK(errorMessage)
            RENNONOR.HandleDALIsMaxRows = Sub(result As CacheItem) MessageBoxHelper.ShowOK("Only part of the data is shown, because it has more rows than the maximum. Please narrow the filter.")
            RENNONOR.GetCredentials = Function(appNamespace As String, server As String, database As String) New AppDBCredentials With {
                .APPNAMESPACE = appNamespace,
                .Server = server,
                .ServerShortName = server,
                .Database = database,
                .UserName = Screens.My.Settings.DBUserName,
                .Password = Screens.My.Settings.DBPassword}

            WFSV.MainThreadId = Threading.Thread.CurrentThread.ManagedThreadId
            WFSV.AppTitle = RENNONOR.AppDisplayName
            WFSV.IsAutoCollapseFilterPanel = True
            WFSV.LogUserActivity = AddressOf LogUserActivity

            SignIn.SecurityWebServiceURL = Screens.My.Settings.SecurityWebServiceURL
        End Sub

        ''' <summary>
        ''' A line of user activity goes to the trace log, and counts as activity.
        ''' </summary>
        Private Shared Sub LogUserActivity(text As String)
            RENNONOR.LastActivityDateTime = Date.Now
            Trace.WriteLine($"{Date.Now:yyyy-MM-dd HH:mm:ss} {WFSV.CurrentUser?.DisplayName} {text}")
        End Sub

        ''' <summary>
        ''' An exception no screen caught: logged as a Windows method exception and shown.
        ''' </summary>
        Private Shared Sub HandleUnexpectedException(ex As Exception)
            Try
                GeneralHelpers.LogError("Unhandled Exception", Enums.ErrorType.WindowsMethodException, Nothing, ex.Message, Nothing, ex, Nothing, Nothing, Nothing, Nothing, SignIn.UserName, Nothing, Nothing, Nothing)
            Catch logEx As Exception
                Trace.WriteLine(logEx)
            End Try
            MessageBoxHelper.ShowOK($"An unexpected error occurred:{vbCrLf}{vbCrLf}{ex.Message}")
        End Sub

    End Class
End Namespace
