Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace Global.TELRAREL.Main
    ''' <summary>
    ''' The sign-in steps the login screens share: the database connection, the Security web service's
    ''' checks (SecurityHelper), the two-factor dialogs, and the signed-in user with its permissions.
    ''' A class rather than a module, so that its names stay out of the screens' namespace.
    ''' </summary>
    Public NotInheritable Class SignIn

#Region "Settings"

        ''' <summary>The Security web service's address (My.Settings.SecurityWebServiceURL).</summary>
        Public Shared Property SecurityWebServiceURL As String

        ''' <summary>This machine's name, which the service remembers for a trusted device.</summary>
        Public Shared ReadOnly Property DeviceName As String = Environment.MachineName

        ''' <summary>The signed-in user's login name, which a password change is sent with.</summary>
        Public Shared Property UserName As String

#End Region

#Region "Database"

        ''' <summary>
        ''' Opens RENNONOR.DataLayer on the database. Returns Nothing when connected, otherwise the
        ''' connection error (the earlier data layer is kept).
        ''' </summary>
        Public Shared Function OpenDataLayer(server As String, database As String, dbUserName As String, dbPassword As String) As String
            Dim credentials As New AppDBCredentials With {
                .APPNAMESPACE = RENNONOR.AppNamespace,
                .Server = server,
                .ServerShortName = server,
                .Database = database,
                .UserName = dbUserName,
                .Password = dbPassword
            }
            Dim dataLayer As New AppDBService(credentials)
            RENNONOR.LastDatabaseServer = server
            Dim previous As AppDBService = RENNONOR.DataLayer
            ' OpenConn already reads through RENNONOR.DataLayer (procedure data, Config).
            RENNONOR.DataLayer = dataLayer
            If Not dataLayer.OpenConn(server, database, dbUserName, dbPassword) Then
                RENNONOR.DataLayer = previous
                Return dataLayer.DBConnection.ConnectionError
            End If
            ' The database's id in Config, which the signed-in user carries (the CCH helper reads the same).
            credentials.DatabaseID = dataLayer.Config.Get(Nothing).GetSingleValue(Of Integer?)(DAL.Silos.Config.Fields.DATABASEID)
            Return Nothing
        End Function

#End Region

#Region "Sign in"

        ''' <summary>
        ''' Checks the user name and password with the Security web service and, when it asks for one,
        ''' the two-factor access code; then makes the user WFSV.CurrentUser, with its change log option. A refusal is shown to the
        ''' user and gives False.
        ''' </summary>
        Public Shared Function Verify(userName As String, password As String) As Boolean
            Dim result As SecurityHelper.VerifyLoginResult = SecurityHelper.VerifyLogin(userName, password, DeviceName, SecurityWebServiceURL)
            If Not result.Success Then
                GeneralHelpers.LogError("Login", Enums.ErrorType.LoginValidation, Nothing, result.ErrorMessage, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, userName, Nothing, Nothing, Nothing)
                MessageBoxHelper.ShowOK(result.ErrorMessage)
                Return False
            End If

            Dim dbUserID As Integer? = result.DBUserID
            If result.IsTwoFactorAccessCodeRequired Then
                dbUserID = VerifyTwoFactor(userName, password, result)
                If Not dbUserID.HasValue Then Return False
            End If

            SignIn.UserName = userName
            WFSV.CurrentUser = LoadCurrentUser(dbUserID.Value)
            ' The user's Change Log option (User Options), which the silos read to log their saves.
            Dim security As CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(dbUserID.Value)
            If security.Success AndAlso security.IsSingleRow Then RENNONOR.HasChangeLog = security.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
            WFSV.LogUserActivity.Invoke($"{userName} logged in")
            Return True
        End Function

        ''' <summary>
        ''' Asks how the code is to come (Login_TwoFactor), then for the code itself
        ''' (Login_TwoFactorValidate), which signs in again with it. Nothing when the user gives up.
        ''' </summary>
        Private Shared Function VerifyTwoFactor(userName As String, password As String, loginResult As SecurityHelper.VerifyLoginResult) As Integer?
            Dim twoFactor As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(
                GetType(Screens.Login_TwoFactor.Editor.Configuration),
                New Screens.Login_TwoFactor.Editor.SpawnParameters With {
                    .DBUserID = loginResult.DBUserID,
                    .TwoFactorTypeID = loginResult.DefaultTwoFactorTypeID,
                    .MaskedEmailAddress = loginResult.MaskedEmailAddress,
                    .IsTwoFactorAuthenticatorEmailSent = loginResult.IsTwoFactorAuthenticatorEmailSent})
            If twoFactor Is Nothing OrElse twoFactor.Result <> DialogResult.OK Then Return Nothing

            Dim validate As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(
                GetType(Screens.Login_TwoFactorValidate.Editor.Configuration),
                New Screens.Login_TwoFactorValidate.Editor.SpawnParameters With {
                    .UserName = userName,
                    .Password = password,
                    .TwoFactorTypeID = CType(twoFactor.Fields, Screens.Login_TwoFactor.Editor.Fields).TwoFactorTypeID,
                    .MaskedEmailAddress = loginResult.MaskedEmailAddress})
            If validate Is Nothing OrElse validate.Result <> DialogResult.OK Then Return Nothing

            Return CType(validate.Fields, Screens.Login_TwoFactorValidate.Editor.Fields).DBUserID
        End Function

        ''' <summary>
        ''' The user with the permissions of its role's security groups, as the database holds them. A
        ''' group the role does not hold stays AccessDenied.
        ''' </summary>
        Public Shared Function LoadCurrentUser(dbUserID As Integer) As CurrentUser
            Dim user As CacheItem = RENNONOR.DataLayer.DBUser_Internal.Get(dbUserID)
            If Not user.Success Then Throw New Structures.CacheItemException(user)
            If Not user.IsSingleRow Then Throw New Structures.CacheItemException(user, True)

            Dim permissions As CacheItem = RENNONOR.DataLayer.Permissions.Get(dbUserID)
            If Not permissions.Success Then Throw New Structures.CacheItemException(permissions)

            Dim currentUser As New CurrentUser With {
                .UserID = dbUserID,
                .DisplayName = user.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_Internal.Fields.DISPLAYNAME),
                .UserRoleID = user.Data.Rows(0).Field(Of Integer?)(DAL.Silos.DBUser_Internal.Fields.USERROLEID),
                .DatabaseID = RENNONOR.DataLayer.DBConnection.AppDbCredentials.DatabaseID
            }
            For Each row As DataRow In permissions.Data.Rows
                currentUser.UserRole = row.Field(Of String)(DAL.Silos.Permissions.Fields.USERROLENAME)
                currentUser.SecurityContext.SetPermissionType(row.Field(Of String)(DAL.Silos.Permissions.Fields.SECURITYGROUPNAME),
                                                              ToPermissionType(row.Field(Of Integer?)(DAL.Silos.Permissions.Fields.PERMISSIONTYPEID)))
            Next
            Return currentUser
        End Function

        ''' <summary>
        ''' The database's permission types (1 Full Access, 2 Read Only, 3 Access Denied) as the
        ''' framework's.
        ''' </summary>
        Private Shared Function ToPermissionType(dbPermissionTypeID As Integer?) As RalnoRo.WinForms.Security.PermissionType
            Select Case dbPermissionTypeID
                Case 1
                    Return RalnoRo.WinForms.Security.PermissionType.Enabled
                Case 2
                    Return RalnoRo.WinForms.Security.PermissionType.ReadOnly
                Case Else
                    Return RalnoRo.WinForms.Security.PermissionType.AccessDenied
            End Select
        End Function

#End Region

    End Class
End Namespace
