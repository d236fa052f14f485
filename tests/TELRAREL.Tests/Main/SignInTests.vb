Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main
Imports Xunit

''' <summary>
''' The Security web service stand-in on its own port, answering from the loaded database. It runs as a
''' process of its own, as .ci/start runs it: closing an HttpListener in the test process can abort Mono.
''' </summary>
Public Class SecurityServiceFixture
    Implements IDisposable
    Public Const Url As String = "http://127.0.0.1:5097/"
    Private ReadOnly _service As Process = Process.Start(New ProcessStartInfo(Process.GetCurrentProcess().MainModule.FileName, $"SecurityService.exe --url {Url}") With {
        .UseShellExecute = False, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
    Public Sub New()
        For i As Integer = 1 To 40
            Try
                Using client As New Net.Sockets.TcpClient("127.0.0.1", 5097)
                    Exit For
                End Using
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(250)
            End Try
        Next
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        _service.Kill()
        _service.WaitForExit()
        _service.Dispose()
    End Sub
End Class

''' <summary>
''' Sign-in through SecurityHelper and the Security web service, and the signed-in user's permissions
''' as the database gives them (seeded: admin with every group, user with the day-to-day groups).
''' </summary>
Public Class SignInTests
    Implements IClassFixture(Of SecurityServiceFixture)

    Public Sub New(fixture As SecurityServiceFixture)
        If RENNONOR.DataLayer Is Nothing Then Assert.Null(SignIn.OpenDataLayer("127.0.0.1", "telrarel", "telrarel", "telrarel"))
    End Sub

    <Fact>
    Public Sub VerifyLogin_SignsInTheSeededAdministrator()
        Dim result = SecurityHelper.VerifyLogin("admin", "telrarel1", "tests", SecurityServiceFixture.Url)
        Assert.True(result.Success, result.ErrorMessage)
        Assert.Equal(1, result.DBUserID)
        Assert.False(result.IsTwoFactorAccessCodeRequired)
    End Sub

    <Theory>
    <InlineData("admin", "wrong-password")>
    <InlineData("nobody", "telrarel1")>
    Public Sub VerifyLogin_RefusesWithTheServiceMessage(userName As String, password As String)
        Dim result = SecurityHelper.VerifyLogin(userName, password, "tests", SecurityServiceFixture.Url)
        Assert.False(result.Success)
        Assert.Null(result.DBUserID)
        Assert.Equal("The username or password is incorrect", result.ErrorMessage)
    End Sub

    <Fact>
    Public Sub LoadCurrentUser_GivesTheAdministratorEveryGroup()
        Dim user = SignIn.LoadCurrentUser(1)
        Assert.Equal("Administrator", user.DisplayName)
        Assert.Equal("Admin", user.UserRole)
        Assert.Equal(PermissionType.Enabled, user.SecurityContext.GetPermissionType("Admin", False))
        Assert.Equal(PermissionType.Enabled, user.SecurityContext.GetPermissionType("System"))
    End Sub

    <Fact>
    Public Sub LoadCurrentUser_GivesThePlainUserOnlyItsRolesGroups()
        Dim context = SignIn.LoadCurrentUser(2).SecurityContext
        Assert.Equal(PermissionType.Enabled, context.GetPermissionType("TDO Submissions", False))
        Assert.Equal(PermissionType.ReadOnly, context.GetPermissionType("Clients Basic Info", False))
        Assert.Equal(PermissionType.AccessDenied, context.GetPermissionType("Admin", False))
    End Sub

    <Fact>
    Public Sub ValidateTwoFactorAccessCode_WithoutASecretKey_GivesAnError()
        ' The seeded administrator has no authenticator app secret key.
        Dim result = SecurityHelper.ValidateTwoFactorAccessCode(2, 1, "123456")
        Assert.Contains("Two Factor Secret Key is not configured", result?.CriticalErrorMessage)
    End Sub
End Class
