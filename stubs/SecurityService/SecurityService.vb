' Stand-in for TELRAREL's Security web service, a server that is not in this repository. It answers
' the JSON POSTs that TELRAREL.Common.Helpers.SecurityHelper sends (VerifyLogin, VerifySession,
' passwordchange, passwordreset, TwoFactorAuthenticatorRequest, TwoFactorAccessCodeRequest) from the
' users in the TELRAREL database, and grants nothing the database does not hold. A refusal is an
' HTTP 400 whose body is {"ErrorMessage": "..."}, which SecurityHelper shows as it is.
' The same listener stands in for the web site's web service (Config WEBSERVICEURL, also a host not in
' this repository): GET Base/HelpTextUpdate and CaptionHelper/UpdateCaptions reload the help texts and
' captions the site shows from the database, and answer how many there are.
'
'   mono SecurityService.exe [--url http://127.0.0.1:5081/] [--db "Host=127.0.0.1;Database=telrarel;..."]
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Module Program

    Public Const DefaultUrl As String = "http://127.0.0.1:5081/"
    Public Const DefaultDatabase As String = "Host=127.0.0.1;Port=5432;Database=telrarel;Username=telrarel;Password=telrarel"

    Public Const LoginRefused As String = "The username or password is incorrect"
    Public Const AccessCodeRefused As String = "The Access Code is incorrect or has expired"
    Public Const SessionRefused As String = "Your session is no longer valid, please log in again"

    Public Sub Main(args As String())
        Dim url As String = If(Arg(args, "--url"), If(Environment.GetEnvironmentVariable("TELRAREL_SECURITY_URL"), DefaultUrl))
        Dim db As String = If(Arg(args, "--db"), If(Environment.GetEnvironmentVariable("TELRAREL_SECURITY_DB"), DefaultDatabase.Replace("=telrarel;U", "=" & If(Environment.GetEnvironmentVariable("TELRAREL_DB"), "telrarel") & ";U")))
        Start(url, db)
        Console.WriteLine($"Security web service stand-in listening on {url}")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Starts answering on url from the database; the listener runs on a background thread until it
    ''' is stopped.
    ''' </summary>
    Public Function Start(url As String, connectionString As String) As HttpListener
        If Not url.EndsWith("/") Then url &= "/"
        Dim service As New Service(New Users(connectionString))
        Dim listener As New HttpListener()
        listener.Prefixes.Add(url)
        listener.Start()
        Dim listenLoop As New Threading.Thread(
            Sub()
                Do
                    Dim context As HttpListenerContext
                    Try
                        context = listener.GetContext()
                    Catch ex As Exception
                        ' The listener was closed.
                        Exit Do
                    End Try
                    Threading.ThreadPool.QueueUserWorkItem(Sub() service.Answer(context))
                Loop
            End Sub) With {.IsBackground = True}
        listenLoop.Start()
        Return listener
    End Function

    Private Function Arg(args As String(), name As String) As String
        Dim i As Integer = Array.IndexOf(args, name)
        Return If(i >= 0 AndAlso i + 1 < args.Length, args(i + 1), Nothing)
    End Function

End Module

''' <summary>
''' One request in, one answer out: routes on the last path segment (case-insensitive).
''' </summary>
Public Class Service

    Private ReadOnly _users As Users

    Public Sub New(users As Users)
        _users = users
    End Sub

    Public Sub Answer(context As HttpListenerContext)
        Dim status As Integer = 200
        Dim reply As Object = New JObject()
        Try
            Dim body As JObject
            Using reader As New StreamReader(context.Request.InputStream, Encoding.UTF8)
                Dim text As String = reader.ReadToEnd()
                body = If(String.IsNullOrWhiteSpace(text), New JObject(), JObject.Parse(text))
            End Using
            Dim route As String = context.Request.Url.Segments.Last().Trim("/"c).ToLowerInvariant()
            If context.Request.HttpMethod <> "POST" AndAlso Not (route = "helptextupdate" OrElse route = "updatecaptions") Then
                Throw New Refusal("Only POST requests are answered", 405)
            End If
            Select Case route
                Case "verifylogin" : reply = VerifyLogin(body)
                Case "verifysession" : VerifySession(body)
                Case "passwordchange" : PasswordChange(body)
                Case "passwordreset" : PasswordReset(body)
                Case "twofactorauthenticatorrequest" : _users.RequestAuthenticatorEmail(KnownUser(body))
                Case "twofactoraccesscoderequest" : _users.IssueAccessCode(KnownUser(body))
                Case "helptextupdate", "updatecaptions" : reply = _users.WebTexts(route = "helptextupdate")
                Case Else : Throw New Refusal($"Unknown request '{route}'", 404)
            End Select
        Catch ex As Refusal
            status = ex.Status
            reply = New JObject(New JProperty("ErrorMessage", ex.Message))
        Catch ex As Exception
            Console.Error.WriteLine(ex)
            status = 500
            reply = New JObject(New JProperty("ErrorMessage", $"The Security Web Service could not answer: {ex.Message}"))
        End Try
        Try
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(reply))
            context.Response.StatusCode = status
            context.Response.ContentType = "application/json"
            context.Response.ContentLength64 = bytes.Length
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.OutputStream.Close()
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the user name and password. A user with two-factor authentication must then send the
    ''' access code (TwoFactorTypeID 1: the emailed code, 2: the authenticator app); until it does,
    ''' the answer only says that a code is required. A sign-in is recorded as a login session.
    ''' </summary>
    Private Function VerifyLogin(body As JObject) As JObject
        Dim user As UserRow = _users.CheckPassword(body.Value(Of String)("UserName"), body.Value(Of String)("Password"))
        If user Is Nothing Then Throw New Refusal(LoginRefused)

        Dim accessCode As String = body.Value(Of String)("TwoFactorAccessCode")
        Dim reply As New JObject(New JProperty("DBUserID", user.DBUserID),
                                 New JProperty("DefaultTwoFactorTypeID", If(String.IsNullOrEmpty(user.TwoFactorSecretKey), 1, 2)),
                                 New JProperty("TwoFactorExpiryDays", Nothing),
                                 New JProperty("IsTwoFactorAuthenticatorEmailSent", Not String.IsNullOrEmpty(user.TwoFactorSecretKey)),
                                 New JProperty("MaskedEmailAddress", Mask(user.EmailAddress)),
                                 New JProperty("IsTwoFactorAccessCodeRequired", False))

        If user.HasTwoFactor Then
            If String.IsNullOrWhiteSpace(accessCode) Then
                reply("IsTwoFactorAccessCodeRequired") = True
                Return reply
            End If
            If Not _users.IsAccessCode(user, body.Value(Of Integer?)("TwoFactorTypeID"), accessCode) Then Throw New Refusal(AccessCodeRefused)
        End If
        _users.RecordLogin(user.DBUserID, body.Value(Of Integer?)("ProcessID"), body.Value(Of String)("DeviceName"))
        Return reply
    End Function

    ''' <summary>
    ''' A session holds while the user is active and has not been logged out by force.
    ''' </summary>
    Private Sub VerifySession(body As JObject)
        Dim dbUserID As Integer = KnownUser(body)
        Dim logOutNotes As String = _users.ForcedLogOutNotes(dbUserID)
        If logOutNotes IsNot Nothing Then Throw New Refusal(logOutNotes)
    End Sub

    Private Sub PasswordChange(body As JObject)
        Dim user As UserRow = _users.CheckPassword(body.Value(Of String)("LoginName"), body.Value(Of String)("OldPassword"))
        If user Is Nothing Then Throw New Refusal(LoginRefused)
        _users.SavePassword(user.DBUserID, body.Value(Of String)("NewPassword"))
    End Sub

    ''' <summary>
    ''' Gives the user a temporary password, which the security job emails. An unknown user name gets
    ''' the same answer, so the reply does not tell which names exist.
    ''' </summary>
    Private Sub PasswordReset(body As JObject)
        Dim userName As String = body.Value(Of String)("UserName")
        Dim user As UserRow = If(String.IsNullOrWhiteSpace(userName), Nothing, _users.FindByUserName(userName))
        If user IsNot Nothing AndAlso user.IsActive Then _users.RequestPasswordReset(user.DBUserID)
    End Sub

    Private Function KnownUser(body As JObject) As Integer
        Dim user As UserRow = _users.FindByID(body.Value(Of Integer?)("DBUserID"))
        If user Is Nothing OrElse Not user.IsActive Then Throw New Refusal(SessionRefused)
        Return user.DBUserID
    End Function

    ''' <summary>
    ''' "jsmith@example.com" becomes "j*****@example.com".
    ''' </summary>
    Private Shared Function Mask(emailAddress As String) As String
        If String.IsNullOrEmpty(emailAddress) OrElse Not emailAddress.Contains("@") Then Return emailAddress
        Dim at As Integer = emailAddress.IndexOf("@"c)
        Return emailAddress.Substring(0, 1) & New String("*"c, Math.Max(at - 1, 1)) & emailAddress.Substring(at)
    End Function

End Class

''' <summary>
''' A request the service turns down; its message goes back as ErrorMessage.
''' </summary>
Public Class Refusal
    Inherits Exception
    Public ReadOnly Property Status As Integer
    Public Sub New(message As String, Optional status As Integer = 400)
        MyBase.New(message)
        Me.Status = status
    End Sub
End Class
