' Keeps an application's SQL Server logins, database users and roles in step with its user tables,
' sends security emails, and posts login, session, password and two factor requests to a security
' web service. ProcessAllSecurity drives maintenance by calling the private steps in sequence.
' Each step returns a JobHelperResult whose IsCriticalError ends the run, and progress goes out
' through the caller's AddInfo, AddWarning and AddError delegates. Server level work uses a second
' AppDBService opened on master with the same credentials, while users and roles change on the
' passed connection. Names and values placed in SQL text pass through QuoteSqlName or
' EscapeSqlLiteral.
Imports System.Net.Http
Imports Newtonsoft.Json
Imports Google.Authenticator
Imports System.Text
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework

Namespace Helpers

Public Class SecurityHelper

    ''' <summary>
    ''' Runs the security steps in a fixed order and returns the first result that is a critical
    ''' error, skipping every later step except putting back dropped role memberships. Deployment
    ''' runs rebuild SQL Server users and password state. Scheduled runs send pending reset,
    ''' verification and two factor emails instead. The result of the final policy step is returned
    ''' as it is.
    ''' </summary>
    Public Shared Function ProcessAllSecurity(
        ByRef appDbService As AppDBService,
        AddInfo As Action(Of String, Boolean),
        AddWarning As Action(Of String),
        AddError As Action(Of String),
        Optional isDeployment As Boolean = False,
        Optional ByVal sqlServerUserList As List(Of String) = Nothing) As Structures.JobHelperResult

        Dim result As New Structures.JobHelperResult

        AddInfo.Invoke("Checking for Unauthorized SQL Sessions ...", True)
        ' Inside ValidateSQLSessions, failures in the blocking path go to AddError and the loop
        ' carries on. So the run stops here only when the access list or a user's login sessions
        ' cannot be read.
        result = ValidateSQLSessions(appDbService, AddInfo, AddWarning, AddError)
        If result.IsCriticalError Then
            Return result
        End If

        AddInfo.Invoke("Clearing inactive Users ...", True)
        ' Database users reported by SQLUser_Invalid are dropped before memberships and roles are
        ' touched. A user dropped here is not counted among the members that SQLRoleMemberDropAll
        ' removes.
        result = ClearInvalidUsers(appDbService, AddInfo)
        If result.IsCriticalError Then
            Return result
        End If

        ' Memberships are removed ahead of ProcessAllRoles because SQL Server refuses DROP ROLE
        ' while a role still has members. They are put back by SQLRoleMemberAddAll after
        ' missing users have been created, so newly created users receive them too, or before
        ' returning when a later step fails.
        AddInfo.Invoke("Dropping all Role Memberships ...", True)
        result = SQLRoleMemberDropAll(appDbService)
        If result.IsCriticalError Then
            Return result
        End If

        AddInfo.Invoke("Processing all Roles ...", True)
        ' Roles are dropped and created while no memberships exist. A failure here still restores
        ' memberships before returning, so the database is not left with every role empty.
        result = ProcessAllRoles(appDbService)
        If result.IsCriticalError Then
            SQLRoleMemberAddAll(appDbService)
            Return result
        End If

        ' Login cleanup runs for deployments against a database that is not the live backup, or
        ' for any run on the live server. A run that matches neither leaves server logins alone
        ' and goes straight to the missing login check.
        If (isDeployment AndAlso Not appDbService.IsLiveBackupDatabase) OrElse RENNONOR.DataLayer.IsLiveServer Then
            If sqlServerUserList Is Nothing Then
                ' The list is read with the argument False, while CheckForMissingLogins reads the
                ' same source with True. If this read fails, memberships are restored before the
                ' error is returned.
                Dim sqlServerUserListCacheItem = RENNONOR.DataLayer.DBUser_SQLServerList.Get(False)
                If Not sqlServerUserListCacheItem.Success Then
                    SQLRoleMemberAddAll(appDbService)
                    Return New Structures.JobHelperResult(sqlServerUserListCacheItem.ExtendedErrorMessage)
                End If
                ' Names are lowercased because ClearInactiveLogins compares them with lowercased
                ' login names. For example, a row "User1" becomes "user1" and matches the login
                ' "ns_user1" after the prefix is stripped. A list passed in by the caller is used
                ' as given.
                sqlServerUserList = (From x As DataRow In sqlServerUserListCacheItem.Data.AsEnumerable Select x.Field(Of String)(DAL.Silos.DBUser_SQLServerList.Fields.USERNAME).ToLower).ToList
            End If

            AddInfo.Invoke("Clearing inactive Logins ...", True)
            result = ClearInactiveLogins(appDbService, sqlServerUserList, AddInfo, AddWarning)
            If result.IsCriticalError Then
                SQLRoleMemberAddAll(appDbService)
                Return result
            End If
        End If

        AddInfo.Invoke("Checking for missing Logins ...", True)
        ' A user whose login is absent gets a password reset request filed against it. The login
        ' is not created in this step.
        result = CheckForMissingLogins(appDbService, AddInfo, AddWarning, AddError)
        If result.IsCriticalError Then
            SQLRoleMemberAddAll(appDbService)
            Return result
        End If

        If isDeployment Then
            AddInfo.Invoke("Processing all Windows Users ...", True)
            ' Deployment rebuilds each listed login and database user through ProcessUser with
            ' isResetLogin False. Existing logins keep their passwords, and only absent logins are
            ' created with the stored temporary password.
            result = ProcessAllSQLServerUsers(appDbService)
            If result.IsCriticalError Then
                SQLRoleMemberAddAll(appDbService)
                Return result
            End If

            AddInfo.Invoke("Processing all User Passwords ...", True)
            result = ProcessDBUserPassword(appDbService)
            If result.IsCriticalError Then
                SQLRoleMemberAddAll(appDbService)
                Return result
            End If
        Else
            AddInfo.Invoke("Processing Password Resets ...", True)
            ' On scheduled runs the three email steps run in this order. Each one stops at its
            ' first critical error, and rows it has already handled stay handled.
            result = ProcessPasswordResets(appDbService, AddInfo, AddError)
            If result.IsCriticalError Then
                SQLRoleMemberAddAll(appDbService)
                Return result
            End If

            AddInfo.Invoke("Processing Email Address Verification Requests ...", True)
            result = ProcessEmailVerificationRequests(appDbService, AddInfo, AddError)
            If result.IsCriticalError Then
                SQLRoleMemberAddAll(appDbService)
                Return result
            End If

            AddInfo.Invoke("Processing Two Factor Authentication Setup Emails ...", True)
            result = ProcessTwoFactorSetupEmails(appDbService, AddInfo, AddError)
            If result.IsCriticalError Then
                SQLRoleMemberAddAll(appDbService)
                Return result
            End If
        End If

        AddInfo.Invoke("Checking for missing Users ...", True)
        ' This step follows both branches so that users whose logins were just created or reset
        ' get a database user before memberships are put back. SQLRoleMemberAddAll can then
        ' include them.
        result = CreateMissingUsers(appDbService, AddWarning)
        If result.IsCriticalError Then
            SQLRoleMemberAddAll(appDbService)
            Return result
        End If

        AddInfo.Invoke("Adding all Role Memberships ...", True)
        ' This is the normal restore of the memberships dropped earlier. If it fails, permissions
        ' are not updated and the password policy check does not run.
        result = SQLRoleMemberAddAll(appDbService)
        If result.IsCriticalError Then
            Return result
        End If

        AddInfo.Invoke("Updating permissions ...", True)
        ' The isDeployment flag changes only how REVOKE statements are reported.
        result = RevokeAndGrant(appDbService, AddInfo, AddWarning, isDeployment)
        If result.IsCriticalError Then
            Return result
        End If

        AddInfo.Invoke("Checking Login Password Policy ...", True)
        ' No IsCriticalError check follows, so the outcome of the policy check becomes the outcome
        ' of the whole run.
        result = CheckLoginPasswordPolicy(appDbService, AddInfo)

        Return result

    End Function

    ''' <summary>
    ''' Rebuilds the server login and the database user for one DBUser row. The login name is
    ''' APPNAMESPACE, an underscore and the user name; for example, namespace "ns" and user "user1"
    ''' give "ns_user1". The login is created in master if absent, or its password is reset when
    ''' isResetLogin is True. The database user is then dropped if present and created again for
    ''' that login.
    ''' </summary>
    Public Shared Function ProcessUser(
        ByVal dbUserId As Integer,
        ByRef appDBService As AppDBService,
        isResetLogin As Boolean,
        Optional ByVal password As String = Nothing) As Structures.JobHelperResult

        ' Fields below are read from the first row of this result. The row count is not checked,
        ' only Success.
        Dim dbUsers As DAL.Framework.CacheItem = appDBService.DBUser.Get(dbUserId)
        If Not dbUsers.Success Then
            Return New Structures.JobHelperResult(dbUsers.ExtendedErrorMessage)
        End If

        ' When no password is supplied, the stored temporary password is used.
        ' ProcessAllSQLServerUsers and ProcessPasswordResets both call without one.
        If password Is Nothing Then
            password = dbUsers.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser.Fields.TEMPORARYPASSWORD)
        End If

        Dim userName As String = dbUsers.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser.Fields.USERNAME)
        Dim isWebUser As Boolean = dbUsers.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser.Fields.ISWEBUSER)
        ' The same name pattern appears in CreateMissingUsers, and in lowercase form in
        ' CheckForMissingLogins, ClearInactiveLogins and CheckLoginPasswordPolicy. Changing it
        ' here alone would make those steps treat the login as missing or inactive.
        Dim loginName As String = $"{appDBService.APPNAMESPACE}_{userName}"

        ' Logins are server objects, so they are read and changed through a separate connection to
        ' master on the same server with the same credentials. Each return path below closes it
        ' first.
        Dim masterDBService As New AppDBService
        masterDBService.OpenConn(
            appDBService.DBConnection.AppDbCredentials.Server,
            "master",
            appDBService.DBConnection.AppDbCredentials.UserName,
            appDBService.DBConnection.AppDbCredentials.Password
            )
        ' The explicit COLLATE applies the current database's default collation to the stored
        ' name. That collation decides whether the match is case sensitive.
        Dim logins As DAL.Framework.CacheItem = masterDBService.ExecuteSqlSelect($"SELECT * FROM sys.sql_logins WHERE name COLLATE DATABASE_DEFAULT = N'{EscapeSqlLiteral(loginName)}'")
        If Not logins.Success Then
            masterDBService.CloseConn()
            Return New Structures.JobHelperResult(logins.ExtendedErrorMessage)
        End If

        If GeneralHelpers.IsEmpty(logins.Data) Then
            ' Outside Azure, CHECK_POLICY = OFF is appended so the temporary password is not held
            ' to the server password policy. On Azure the clause is left out. The password is
            ' embedded as an escaped N'' literal.
            Dim procResult As DAL.Framework.ProcResult = masterDBService.ExecuteSqlCommand($"CREATE LOGIN {QuoteSqlName(loginName)} WITH PASSWORD = N'{EscapeSqlLiteral(password)}'{If(masterDBService.IsAzure, "", ", CHECK_POLICY = OFF")}", Nothing, True)
            If Not procResult.Success Then
                masterDBService.CloseConn()
                Return New Structures.JobHelperResult($"Failed to create login for '{userName}': {procResult.ErrorMessage}")
            End If
        ElseIf isResetLogin Then
            Dim procResult As DAL.Framework.ProcResult = masterDBService.ExecuteSqlCommand($"ALTER LOGIN {QuoteSqlName(loginName)} WITH PASSWORD = N'{EscapeSqlLiteral(password)}'", Nothing, True)
            If Not procResult.Success Then
                masterDBService.CloseConn()
                Return New Structures.JobHelperResult($"Failed to alter login for '{userName}': {procResult.ErrorMessage}")
            End If
        End If
        masterDBService.CloseConn()

        ' This lookup runs on the application database, where the user lives, not on master.
        Dim users As DAL.Framework.CacheItem = appDBService.ExecuteSqlSelect($"SELECT * FROM sys.database_principals WHERE name = N'{EscapeSqlLiteral(userName)}'")
        If Not users.Success Then
            Return New Structures.JobHelperResult(users.ExtendedErrorMessage)
        End If

        ' An existing user is dropped so that CREATE USER below maps the name to the login's
        ' current SID. Dropping also removes the user's role memberships; within
        ' ProcessAllSecurity they are restored later by SQLRoleMemberAddAll.
        If GeneralHelpers.IsSingleRow(users.Data) Then
            Dim procResult As DAL.Framework.ProcResult = appDBService.ExecuteSqlCommand($"DROP USER {QuoteSqlName(userName)}")
            If Not procResult.Success Then
                Return New Structures.JobHelperResult(procResult.ExtendedErrorMessage)
            End If
        End If

        ' Creating the user can fail if the login does not exist, for instance when the earlier
        ' CREATE LOGIN used a different name. The error is returned as it is.
        Dim procResult2 As DAL.Framework.ProcResult = appDBService.ExecuteSqlCommand($"CREATE USER {QuoteSqlName(userName)} FOR LOGIN {QuoteSqlName(loginName)} WITH DEFAULT_SCHEMA = dbo")
        If Not procResult2.Success Then
            Return New Structures.JobHelperResult(procResult2.ExtendedErrorMessage)
        End If

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Runs ProcessUser, without resetting passwords, for every row returned by
    ''' DBUser_SQLServerList for the given flag. It stops at the first critical error, and users
    ''' processed before that keep their changes.
    ''' </summary>
    Friend Shared Function ProcessAllSQLServerUsers(ByRef appDbService As AppDBService, Optional isNotSystem As Boolean = True) As Structures.JobHelperResult

        Dim dbUserWithSqlServerAccounts = appDbService.DBUser_SQLServerList.Get(isNotSystem)
        If Not dbUserWithSqlServerAccounts.Success Then
            Return New Structures.JobHelperResult(dbUserWithSqlServerAccounts.ExtendedErrorMessage)
        End If

        For Each r As DataRow In dbUserWithSqlServerAccounts.Data.Rows
            Dim result As Structures.JobHelperResult = ProcessUser(r.Field(Of Integer)(DAL.Silos.DBUser_SQLServerList.Fields.DBUSERID), appDbService, False)
            If result.IsCriticalError Then
                Return result
            End If
        Next

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Drops the roles listed by DBUserRole_InvalidSQLRole and then creates those listed by
    ''' DBUserRole_MissingSQLRole. DROP ROLE succeeds only if memberships were removed beforehand.
    ''' The first failure ends the step, with earlier drops or creates already applied.
    ''' </summary>
    Private Shared Function ProcessAllRoles(ByRef appDbService As AppDBService) As Structures.JobHelperResult

        Dim invalidRoles = appDbService.DBUserRole_InvalidSQLRole.Get
        If Not invalidRoles.Success Then
            Return New Structures.JobHelperResult(invalidRoles.ExtendedErrorMessage)
        End If

        Dim roleName As String
        Dim result As DAL.Framework.ProcResult
        For Each r As DataRow In invalidRoles.Data.Rows
            roleName = r.Field(Of String)(DAL.Silos.DBUserRole_InvalidSQLRole.Fields.SQLROLENAME)
            result = appDbService.ExecuteSqlCommand($"DROP ROLE {QuoteSqlName(roleName)}")
            If Not result.Success Then
                Return New Structures.JobHelperResult(result.ExtendedErrorMessage)
            End If
        Next

        Dim missingRoles = appDbService.DBUserRole_MissingSQLRole.Get
        If Not missingRoles.Success Then
            Return New Structures.JobHelperResult(missingRoles.ExtendedErrorMessage)
        End If

        For Each r As DataRow In missingRoles.Data.Rows
            roleName = r.Field(Of String)(DAL.Silos.DBUserRole_MissingSQLRole.Fields.SQLROLENAME)
            result = appDbService.ExecuteSqlCommand($"CREATE ROLE {QuoteSqlName(roleName)}")
            If Not result.Success Then
                Return New Structures.JobHelperResult(result.ExtendedErrorMessage)
            End If
        Next

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Wraps the SQLRoleMember_DropAll procedure, turning a failed ProcResult into a critical
    ''' JobHelperResult. ProcessAllSecurity pairs it with SQLRoleMemberAddAll on every exit after
    ''' this point.
    ''' </summary>
    Private Shared Function SQLRoleMemberDropAll(ByRef appDbService As AppDBService) As Structures.JobHelperResult

        Dim result = appDbService.SQLRoleMember_DropAll.Execute
        If Not result.Success Then
            Return New Structures.JobHelperResult(result.ExtendedErrorMessage)
        End If

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Wraps the SQLRoleMember_AddAll procedure in the same way. ProcessAllSecurity calls it both
    ''' as a normal step and as the restore on failure paths, where its own result is discarded.
    ''' </summary>
    Private Shared Function SQLRoleMemberAddAll(ByRef appDbService As AppDBService) As Structures.JobHelperResult

        Dim result = appDbService.SQLRoleMember_AddAll.Execute
        If Not result.Success Then
            Return New Structures.JobHelperResult(result.ExtendedErrorMessage)
        End If

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Runs the RevokeAndGrant procedure and reports the statements it lists in its information
    ''' text. Apart from the procedure's success, nothing here affects the result.
    ''' </summary>
    Private Shared Function RevokeAndGrant(
        ByRef appDbService As AppDBService,
        AddInfo As Action(Of String, Boolean),
        AddWarning As Action(Of String),
        Optional isDeployment As Boolean = False
        ) As Structures.JobHelperResult

        Dim result = appDbService.RevokeAndGrant.Execute

        If Not result.Success Then
            Return New Structures.JobHelperResult(result.ExtendedErrorMessage)
        End If

        If result.HasInformation Then
            ' Splitting on CRLF before CR and LF keeps a Windows line ending from producing an
            ' empty piece, and RemoveEmptyEntries drops any blank lines left over. For example,
            ' "REVOKE a" CRLF "GRANT b" CRLF splits into two entries.
            Dim commands As List(Of String) = result.InformationString.Split(New String() {vbCrLf, vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).ToList
            ' The prefix test is made on the uppercased text, so a lowercase "revoke" also counts.
            ' Lines that start with neither keyword are not reported.
            Dim revokeCommands = commands.Where(Function(x) x.ToUpper.StartsWith("REVOKE")).ToList
            Dim grantCommands = commands.Where(Function(x) x.ToUpper.StartsWith("GRANT")).ToList
            If revokeCommands.Count > 0 Then
                ' During deployment, revokes are raised as a warning. On scheduled runs they go
                ' out as ordinary information, like grants.
                If isDeployment Then
                    AddWarning.Invoke(String.Join(vbCrLf, revokeCommands.ToArray))
                Else
                    AddInfo.Invoke(String.Join(vbCrLf, revokeCommands.ToArray), True)
                End If
            End If
            If grantCommands.Count > 0 Then
                AddInfo.Invoke(String.Join(vbCrLf, grantCommands.ToArray), True)
            End If
        End If

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Runs DBUserPassword_IsCurrent and passes on only its success or failure; whatever it returns
    ''' beyond that is not read.
    ''' </summary>
    Private Shared Function ProcessDBUserPassword(ByRef appDbService As AppDBService) As Structures.JobHelperResult

        Dim result = appDbService.DBUserPassword_IsCurrent.Execute
        If Not result.Success Then
            Return New Structures.JobHelperResult(result.ExtendedErrorMessage)
        End If

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Turns CHECK_POLICY off on every policy-checked SQL login whose name starts with the
    ''' lowercased namespace followed by an underscore. This matches how ProcessUser creates logins
    ''' outside Azure. On Azure the step does nothing. The step stops at the first failure.
    ''' </summary>
    Private Shared Function CheckLoginPasswordPolicy(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean)) As Structures.JobHelperResult

        Dim masterDBService As New AppDBService
        masterDBService.OpenConn(
            appDbService.DBConnection.AppDbCredentials.Server,
            "master",
            appDbService.DBConnection.AppDbCredentials.UserName,
            appDbService.DBConnection.AppDbCredentials.Password
            )

        ' The master connection is opened before the Azure test, so it is closed on this early
        ' return as well.
        If masterDBService.IsAzure Then
            masterDBService.CloseConn()
            Return New Structures.JobHelperResult
        End If

        ' In the LIKE pattern, "\_" with ESCAPE '\' matches a literal underscore and "%" matches
        ' the rest. For namespace "NS" the pattern 'ns\_%' matches "ns_user1" but not "nsuser1".
        ' Whether case matters depends on the collation.
        Dim logins As DAL.Framework.CacheItem = masterDBService.ExecuteSqlSelect(
            "SELECT Name As LoginName FROM sys.sql_logins WHERE is_policy_checked = 1" &
            $" AND name COLLATE DATABASE_DEFAULT LIKE ('{EscapeSqlLiteral(appDbService.APPNAMESPACE.ToLower())}\_%') ESCAPE '\'")
        If Not logins.Success Then
            masterDBService.CloseConn()
            Return New Structures.JobHelperResult(logins.ExtendedErrorMessage)
        End If

        For Each r As DataRow In logins.Data.Rows
            Dim loginName As String = r.Field(Of String)("LoginName")
            Dim result As DAL.Framework.ProcResult = masterDBService.ExecuteSqlCommand($"ALTER LOGIN {QuoteSqlName(loginName)} WITH CHECK_POLICY = OFF")
            If result.Success Then
                ' The executed ALTER LOGIN text is reported for each login that was changed.
                AddInfo.Invoke(result.CommandText, False)
            Else
                masterDBService.CloseConn()
                Return New Structures.JobHelperResult($"Failed to disable login policy for '{loginName}': {result.ErrorMessage}")
            End If
        Next
        masterDBService.CloseConn()

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Takes the SQLAccess rows, one per flagged session, and groups them by DBUserID. For each
    ''' user it reads the authorised login sessions and, if the user is flagged for blocking,
    ''' disables and drops the login and sends alerts. It then logs a text report of both session
    ''' lists.
    ''' </summary>
    Private Shared Function ValidateSQLSessions(
        ByRef appDbService As AppDBService,
        AddInfo As Action(Of String, Boolean),
        AddWarning As Action(Of String),
        AddError As Action(Of String)
        ) As Structures.JobHelperResult

        Dim sqlAccessCacheItem As DAL.Framework.CacheItem = RENNONOR.DataLayer.SQLAccess.Get
        If Not sqlAccessCacheItem.Success Then
            Return New Structures.JobHelperResult(sqlAccessCacheItem.ExtendedErrorMessage)
        End If

        'Loop through each SQL access DB User ...
        For Each dbUserId As Integer? In GeneralHelpers.DistinctValues(Of Integer?)(sqlAccessCacheItem.Data, DAL.Silos.SQLAccess.Fields.DBUSERID)

            Dim userData As DataTable = GeneralHelpers.Filter(sqlAccessCacheItem.Data, DAL.Silos.SQLAccess.Fields.DBUSERID, dbUserId)

            'Get valid sessions ...
            Dim loginSessionCacheItem = RENNONOR.DataLayer.LoginSession.Get(dbUserId)
            ' A failed session read ends the whole check. Users after this one are not reported in
            ' this run.
            If Not loginSessionCacheItem.Success Then
                Return New Structures.JobHelperResult(loginSessionCacheItem.ExtendedErrorMessage)
            End If

            ' User details are taken from the first filtered row. Every row in userData shares
            ' this DBUserID, and the remaining rows are used only for the session listing.
            Dim emailRemoteServerID = userData.Rows(0).Field(Of Integer?)(DAL.Silos.SQLAccess.Fields.EMAILREMOTESERVERID)
            Dim loginName = userData.Rows(0).Field(Of String)(DAL.Silos.SQLAccess.Fields.LOGINNAME)
            Dim userName = userData.Rows(0).Field(Of String)(DAL.Silos.SQLAccess.Fields.USERNAME)
            Dim displayName = userData.Rows(0).Field(Of String)(DAL.Silos.SQLAccess.Fields.DISPLAYNAME)
            Dim emailAddress = userData.Rows(0).Field(Of String)(DAL.Silos.SQLAccess.Fields.EMAILADDRESS)
            Dim isBlockSqlAccess = userData.Rows(0).Field(Of Boolean)(DAL.Silos.SQLAccess.Fields.ISBLOCKSQLACCESS)

            Dim header = If(isBlockSqlAccess,
                $"The following account has been made inactive due to unusual activity",
                $"The following account has been associated with unusual activity"
            )

            If isBlockSqlAccess Then

                ' This connection is built from RENNONOR.DataLayer's credentials rather than
                ' appDbService's, and opens master because logins are server objects.
                Dim dbService As New AppDBService
                dbService.OpenConn(
                    RENNONOR.DataLayer.DBConnection.AppDbCredentials.Server,
                    "master",
                    RENNONOR.DataLayer.DBConnection.AppDbCredentials.UserName,
                    RENNONOR.DataLayer.DBConnection.AppDbCredentials.Password
                )

                ' A successful query with no rows means no disabled login of that name was found,
                ' and only then do the blocking steps below run. A failed query is reported
                ' through AddError.
                Dim sqlLogins As DAL.Framework.CacheItem = dbService.ExecuteSqlSelect($"SELECT * FROM sys.sql_logins WHERE name = '{EscapeSqlLiteral(loginName)}' AND is_disabled = 1")
                If Not sqlLogins.Success Then
                    AddError(sqlLogins.ExtendedErrorMessage)
                End If
                If sqlLogins.IsEmpty Then

                    ' The order is: disable the login, mark the user blocked through
                    ' DBUser_BlockSQLAccess, drop the login, then email the alert address and the
                    ' user. Each failure is passed to AddError and the next step still runs.
                    Dim commandDisableSQLLogin As String = $"ALTER LOGIN {QuoteSqlName(loginName)} DISABLE"
                    Dim procResult As DAL.Framework.ProcResult = dbService.ExecuteSqlCommand(commandDisableSQLLogin)
                    If Not procResult.Success Then
                        AddError(procResult.ExtendedErrorMessage)
                    End If

                    procResult = appDbService.DBUser_BlockSQLAccess.Execute(dbUserId)
                    If Not procResult.Success Then
                        AddError(procResult.ExtendedErrorMessage)
                    End If

                    Dim commandDropSQLLogin As String = $"DROP LOGIN {QuoteSqlName(loginName)}"
                    procResult = dbService.ExecuteSqlCommand(commandDropSQLLogin)
                    If Not procResult.Success Then
                        AddError(procResult.ExtendedErrorMessage)
                    End If

                    ' The admin alert receives this user's flagged rows and the authorised session
                    ' table read above.
                    Dim emailResult As Structures.JobHelperResult = SendEmail_BlockedAdminAlert(userName, userData, loginSessionCacheItem.Data)
                    If emailResult.IsCriticalError Then
                        AddError(emailResult.CriticalErrorMessage)
                    End If

                    emailResult = SendEmail_BlockedUserAlert(emailRemoteServerID, displayName, emailAddress, userName, AddInfo)
                    If emailResult.IsCriticalError Then
                        AddError(emailResult.CriticalErrorMessage)
                    End If

                End If
                dbService.CloseConn()

            End If

            ' The text report is built for every flagged user, whether or not the account was
            ' blocked. Only the opening header differs.
            Dim errorMessage As New StringBuilder

            'Compose error message ...
            errorMessage.AppendLine($"{header}, i.e. accessing SQL Server Database not via {RENNONOR.AppDisplayName}:")
            errorMessage.AppendLine()
            errorMessage.AppendLine($"Username: {userName}")
            errorMessage.AppendLine()
            ' The unauthorised count is the number of flagged rows for this user, and the
            ' authorised count below is the row count of the session read.
            errorMessage.AppendLine($"{userData.Rows.Count} Unauthorised Non-{RENNONOR.AppDisplayName} Session(s)")
            errorMessage.AppendLine()
            For Each r As DataRow In userData.Rows
                errorMessage.AppendLine($"App: {r.Field(Of String)(DAL.Silos.SQLAccess.Fields.APPNAME)}")
                errorMessage.AppendLine($"Machine: {r.Field(Of String)(DAL.Silos.SQLAccess.Fields.MACHINENAME)}")
                errorMessage.AppendLine($"Login Date/Time: {r.Field(Of Date?)(DAL.Silos.SQLAccess.Fields.LOGINDATETIME)}")
                errorMessage.AppendLine($"SessionID: {r.Field(Of Short?)(DAL.Silos.SQLAccess.Fields.SQLSESSIONID)}")
                errorMessage.AppendLine($"ProcessID: {r.Field(Of Integer?)(DAL.Silos.SQLAccess.Fields.PROCESSID)}")
                errorMessage.AppendLine()
            Next

            errorMessage.AppendLine()
            errorMessage.AppendLine($"{loginSessionCacheItem.RowCount} Authorised {RENNONOR.AppDisplayName} Session(s)")
            errorMessage.AppendLine()
            If GeneralHelpers.IsNotEmpty(loginSessionCacheItem.Data) Then
                For Each r As DataRow In loginSessionCacheItem.Data.Rows
                    errorMessage.AppendLine($"SessionID: {r.Field(Of Integer?)(DAL.Silos.LoginSession.Fields.SESSIONID)}")
                    errorMessage.AppendLine($"ProcessID: {r.Field(Of Integer?)(DAL.Silos.LoginSession.Fields.PROCESSID)}")
                    errorMessage.AppendLine($"Login Date/Time: {r.Field(Of Date?)(DAL.Silos.LoginSession.Fields.ADDEDDATETIME)}")
                    errorMessage.AppendLine()
                Next
            End If

            ' The category text follows the block flag, and the remaining arguments are passed as
            ' they stand. The returned item is not checked, so a logging failure does not stop the
            ' loop.
            Dim errorCacheItem = GeneralHelpers.LogError(If(isBlockSqlAccess, "Blocked SQL Access", "SQL Access"), 26, Nothing, errorMessage.ToString)

        Next

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Drops every database user listed by SQLUser_Invalid and reports each drop. The first failure
    ''' ends the step, and drops made before it stay in place.
    ''' </summary>
    Private Shared Function ClearInvalidUsers(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean)) As Structures.JobHelperResult

        Dim sqlUser_InvalidCacheItem = appDbService.SQLUser_Invalid.Get
        If Not sqlUser_InvalidCacheItem.Success Then
            Return New Structures.JobHelperResult(sqlUser_InvalidCacheItem.ExtendedErrorMessage)
        End If

        Dim command As String
        Dim successMessage As String
        Dim userName As String
        Dim result As DAL.Framework.ProcResult
        For Each r As DataRow In sqlUser_InvalidCacheItem.Data.Rows
            userName = r.Field(Of String)(DAL.Silos.SQLUser_Invalid.Fields.USERNAME)
            command = $"DROP USER {QuoteSqlName(userName)}"
            result = appDbService.ExecuteSqlCommand(command)
            If Not result.Success Then
                Return New Structures.JobHelperResult(result.ExtendedErrorMessage)
            End If
            successMessage = $"Dropped inactive SQL User '{userName}'"
            AddInfo.Invoke(successMessage, False)
        Next

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Creates a database user for each row of SQLUser_Missing, bound to the login
    ''' APPNAMESPACE_UserName, and warns before each one. Here the namespace keeps its case, while
    ''' CheckForMissingLogins lowercases it, so matching an existing login relies on the server
    ''' collation.
    ''' </summary>
    Private Shared Function CreateMissingUsers(ByRef appDbService As AppDBService, AddWarning As Action(Of String)) As Structures.JobHelperResult

        Dim sqlUser_MissingCacheItem = appDbService.SQLUser_Missing.Get
        If Not sqlUser_MissingCacheItem.Success Then
            Return New Structures.JobHelperResult(sqlUser_MissingCacheItem.ExtendedErrorMessage)
        End If

        For Each r As DataRow In sqlUser_MissingCacheItem.Data.Rows

            Dim userName = r.Field(Of String)(DAL.Silos.SQLUser_Missing.Fields.USERNAME)
            Dim loginName = $"{appDbService.APPNAMESPACE}_{userName}"

            AddWarning.Invoke($"The SQL User for '{userName}' does not exist, creating SQL User for Login '{loginName}' ...")

            Dim result = appDbService.ExecuteSqlCommand($"CREATE USER {QuoteSqlName(userName)} FOR LOGIN {QuoteSqlName(loginName)} WITH DEFAULT_SCHEMA = dbo")
            If Not result.Success Then
                Return New Structures.JobHelperResult(result.ExtendedErrorMessage)
            End If

        Next

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Handles each pending password reset. Web users are emailed a reset link. Other users have
    ''' their login reset through ProcessUser with the stored temporary password and are then
    ''' emailed that password. Each user is then forced to log out, and the reset email is marked as
    ''' sent.
    ''' </summary>
    Private Shared Function ProcessPasswordResets(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean), AddError As Action(Of String)) As Structures.JobHelperResult

        Dim pendingResets = RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.Get
        If Not pendingResets.Success Then
            Return New Structures.JobHelperResult(pendingResets.ExtendedErrorMessage)
        End If

        Dim result As Structures.JobHelperResult
        Dim procResult As DAL.Framework.ProcResult
        For Each r As DataRow In pendingResets.Data.Rows

            If r.Field(Of Boolean)(DAL.Silos.DBUser_IsAllPasswordResetEmailPending.Fields.ISWEBUSER) Then

                result = SendEmail_WebPasswordReset(
                    r.Field(Of Integer?)(DAL.Silos.DBUser_IsAllPasswordResetEmailPending.Fields.EMAILREMOTESERVERID),
                    r.Field(Of Integer)(DAL.Silos.DBUser_IsAllPasswordResetEmailPending.Fields.DBUSERID),
                    r.Field(Of String)(DAL.Silos.DBUser_IsAllPasswordResetEmailPending.Fields.DISPLAYNAME),
                    r.Field(Of String)(DAL.Silos.DBUser_IsAllPasswordResetEmailPending.Fields.EMAILADDRESS),
                    r.Field(Of String)(DAL.Silos.DBUser_IsAllPasswordResetEmailPending.Fields.COMPOSITEUSERNAME),
                    r.Field(Of String)(DAL.Silos.DBUser_IsAllPasswordResetEmailPending.Fields.VALIDATIONCODE),
                    r.Field(Of Boolean)(DAL.Silos.DBUser_IsAllPasswordResetEmailPending.Fields.ISWEBPASSWORDRESETREQUEST),
                    AddInfo
                )

            Else

                ' A failed login reset returns before the forced logout and before the row is
                ' marked sent.
                result = ProcessUser(r.Field(Of Integer)(DAL.Silos.DBUser_IsAllPasswordResetEmailPending.Fields.DBUSERID), appDbService, True)
                If result.IsCriticalError Then
                    Return result
                End If

                result = SendEmail_TemporaryPassword(
                    r.Field(Of Integer?)(DAL.Silos.DBUser_IsAllPasswordResetEmailPending.Fields.EMAILREMOTESERVERID),
                    r.Field(Of String)(DAL.Silos.DBUser_IsAllPasswordResetEmailPending.Fields.COMPOSITEUSERNAME),
                    r.Field(Of String)(DAL.Silos.DBUser_IsAllPasswordResetEmailPending.Fields.DISPLAYNAME),
                    r.Field(Of String)(DAL.Silos.DBUser_IsAllPasswordResetEmailPending.Fields.EMAILADDRESS),
                    r.Field(Of String)(DAL.Silos.DBUser_IsAllPasswordResetEmailPending.Fields.TEMPORARYPASSWORD),
                    AddInfo
                )
            End If

            ' The forced logout is recorded before the email result is checked. A user whose email
            ' failed is still logged out, and the run then stops without marking the reset as
            ' sent.
            procResult = RENNONOR.DataLayer.DBUser_ForcedLogOutDateTime.Execute(
                r.Field(Of Integer)(DAL.Silos.DBUser_IsAllPasswordResetEmailPending.Fields.DBUSERID),
                "Your password has been reset"
            )
            If Not procResult.Success Then
                Return New Structures.JobHelperResult(procResult.ExtendedErrorMessage)
            End If

            If result.IsCriticalError Then
                Return result
            End If

            ' The sent mark is written only after both the email and the forced logout succeeded.
            procResult = appDbService.DBUser_PasswordResetEmailSent.Execute(r.Field(Of Integer)(DAL.Silos.DBUser_IsAllPasswordResetEmailPending.Fields.DBUSERID))
            If Not procResult.Success Then
                Return New Structures.JobHelperResult(procResult.ExtendedErrorMessage)
            End If

        Next

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' For each pending verification, the link email is sent and then the row is marked sent
    ''' through DBUser_VerifyEmailSent. A failed send returns before the mark is written.
    ''' </summary>
    Private Shared Function ProcessEmailVerificationRequests(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean), AddError As Action(Of String)) As Structures.JobHelperResult

        Dim pendingEmailVerifications = RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.Get
        If Not pendingEmailVerifications.Success Then
            Return New Structures.JobHelperResult(pendingEmailVerifications.ExtendedErrorMessage)
        End If

        Dim result As Structures.JobHelperResult
        Dim procResult As DAL.Framework.ProcResult
        For Each r As DataRow In pendingEmailVerifications.Data.Rows

            result = SendEmail_Verify(
                r.Field(Of Integer)(DAL.Silos.DBUser_IsVerifyEmailPending.Fields.DBUSERID),
                r.Field(Of String)(DAL.Silos.DBUser_IsVerifyEmailPending.Fields.EMAILADDRESS),
                r.Field(Of String)(DAL.Silos.DBUser_IsVerifyEmailPending.Fields.COMPOSITEUSERNAME),
                AddInfo
            )
            If result.IsCriticalError Then
                Return result
            End If

            procResult = appDbService.DBUser_VerifyEmailSent.Execute(r.Field(Of Integer)(DAL.Silos.DBUser_IsVerifyEmailPending.Fields.DBUSERID))
            If Not procResult.Success Then
                Return New Structures.JobHelperResult(procResult.ExtendedErrorMessage)
            End If

        Next

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Sends each pending authenticator setup email. No sent flag is written in this loop, because
    ''' SendEmail_TwoFactorAuthenicatorApp records DBUser_TwoFactorAuthenticatorEmailSent itself
    ''' after a successful send.
    ''' </summary>
    Private Shared Function ProcessTwoFactorSetupEmails(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean), AddError As Action(Of String)) As Structures.JobHelperResult

        Dim pendingTwoFactorSetupEmails = RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.Get
        If Not pendingTwoFactorSetupEmails.Success Then
            Return New Structures.JobHelperResult(pendingTwoFactorSetupEmails.ExtendedErrorMessage)
        End If

        For Each r As DataRow In pendingTwoFactorSetupEmails.Data.Rows

            Dim dbUserID As Integer = r.Field(Of Integer)(DAL.Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.Fields.DBUSERID)
            Dim compositeUserName As String = r.Field(Of String)(DAL.Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.Fields.COMPOSITEUSERNAME)
            Dim emailAddress As String = r.Field(Of String)(DAL.Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.Fields.EMAILADDRESS)

            Dim result As Structures.JobHelperResult = SendEmail_TwoFactorAuthenicatorApp(dbUserID)
            If result.IsCriticalError Then
                Return result
            End If

            AddInfo.Invoke($"The two factor authentication setup for user {compositeUserName} has been emailed to {emailAddress}", False)

        Next

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Compares the users from DBUser_SQLServerList with the SQL logins in master that carry the
    ''' namespace prefix. Any user without a login has an admin password reset request filed, unless
    ''' a reset is already pending.
    ''' </summary>
    Private Shared Function CheckForMissingLogins(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean), AddWarning As Action(Of String), AddError As Action(Of String)) As Structures.JobHelperResult

        Dim dbUserWebCacheItem As DAL.Framework.CacheItem = appDbService.DBUser_SQLServerList.Get(True)
        If Not dbUserWebCacheItem.Success Then
            Return New Structures.JobHelperResult(dbUserWebCacheItem.ExtendedErrorMessage)
        End If

        Dim appNamespaceLower As String = appDbService.APPNAMESPACE.ToLower

        Dim masterDBService As New AppDBService
        masterDBService.OpenConn(
                appDbService.DBConnection.AppDbCredentials.Server,
                "master",
                appDbService.DBConnection.AppDbCredentials.UserName,
                appDbService.DBConnection.AppDbCredentials.Password
            )
        ' Without an ESCAPE clause the underscore here is a one-character wildcard, so the query
        ' can return more than the prefixed logins. The exact test is the Contains check against
        ' the composed name below.
        Dim loginsCacheItem As DAL.Framework.CacheItem = masterDBService.ExecuteSqlSelect(
                "SELECT Name As LoginName FROM sys.sql_logins WHERE type_desc = 'SQL_LOGIN'" &
                $" AND name COLLATE DATABASE_DEFAULT LIKE ('{EscapeSqlLiteral(appNamespaceLower)}_%')")
        ' The master connection is needed only for this read, so it is closed before the result is
        ' checked.
        masterDBService.CloseConn()
        If Not loginsCacheItem.Success Then
            Return New Structures.JobHelperResult(loginsCacheItem.ExtendedErrorMessage)
        End If

        ' Both sides are lowercased before comparing. For example, the login "NS_User1" and the
        ' user "User1" both become "ns_user1".
        Dim loginNames As List(Of String) = (From row In loginsCacheItem.Data.AsEnumerable Select row.Field(Of String)("LoginName").ToLower).ToList

        For Each dbUserRow As DataRow In dbUserWebCacheItem.Data.Rows

            Dim userName = dbUserRow.Field(Of String)(DAL.Silos.DBUser_SQLServerList.Fields.USERNAME).ToLower
            Dim loginName = $"{appNamespaceLower}_{userName}"

            If Not loginNames.Contains(loginName) Then

                ' Users with a reset already pending are skipped, so repeated runs do not file a
                ' second request for the same missing login.
                If Not dbUserRow.Field(Of Boolean)(DAL.Silos.DBUser_SQLServerList.Fields.ISALLPASSWORDRESETEMAILPENDING) Then
                    AddWarning.Invoke($"The SQL Login for '{userName}' is missing, requesting Password Reset ... ")
                    Dim result As DAL.Framework.ProcResult = appDbService.DBUser_AdminPasswordResetRequest.Execute(dbUserRow.Field(Of Integer)(DAL.Silos.DBUser_SQLServerList.Fields.DBUSERID), True)
                    If Not result.Success Then
                        Return New Structures.JobHelperResult(result.ExtendedErrorMessage)
                    End If
                End If

            End If

        Next

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Drops each namespace-prefixed SQL login whose name, without the prefix, is absent from
    ''' sqlServerUserList, and warns for each drop. The list must hold lowercase names, because the
    ''' login names are lowercased before the lookup.
    ''' </summary>
    Private Shared Function ClearInactiveLogins(
        ByRef appDbService As AppDBService,
        sqlServerUserList As List(Of String),
        AddInfo As Action(Of String, Boolean),
        AddWarning As Action(Of String)) As Structures.JobHelperResult

        Dim appNamespaceLower As String = appDbService.APPNAMESPACE.ToLower

        Dim masterDBService As New AppDBService
        masterDBService.OpenConn(
                appDbService.DBConnection.AppDbCredentials.Server,
                "master",
                appDbService.DBConnection.AppDbCredentials.UserName,
                appDbService.DBConnection.AppDbCredentials.Password
            )
        Dim loginsCacheItem As DAL.Framework.CacheItem = masterDBService.ExecuteSqlSelect(
                "SELECT Name As LoginName FROM sys.sql_logins WHERE type_desc = 'SQL_LOGIN'" &
                $" AND name COLLATE DATABASE_DEFAULT LIKE ('{EscapeSqlLiteral(appNamespaceLower)}\_%') ESCAPE '\'")
        If Not loginsCacheItem.Success Then
            masterDBService.CloseConn()
            Return New Structures.JobHelperResult(loginsCacheItem.ExtendedErrorMessage)
        End If

        Dim loginsList As List(Of String) = (From row In loginsCacheItem.Data.AsEnumerable Select row.Field(Of String)("LoginName").ToLower).ToList

        For Each l In loginsList

            ' Replace removes the "namespace_" text wherever it appears in the name. For example,
            ' "ns_olduser" becomes "olduser", which is absent from the list, so DROP LOGIN
            ' [ns_olduser] runs.
            If Not sqlServerUserList.Contains(l.Replace(appNamespaceLower & "_", "")) Then

                Dim result As DAL.Framework.ProcResult = masterDBService.ExecuteSqlCommand($"DROP LOGIN {QuoteSqlName(l)}")
                If result.Success Then
                    Dim successMessage As String = $"Dropped inactive SQL Login '{l}'"
                    AddWarning.Invoke(successMessage)
                Else
                    ' The first failed drop closes the master connection and ends the step. Logins
                    ' dropped before it stay dropped.
                    masterDBService.CloseConn()
                    Return New Structures.JobHelperResult(result.ExtendedErrorMessage)
                End If

            End If

        Next
        masterDBService.CloseConn()

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Posts the user name as JSON to "passwordreset", resolved against url. Under Uri rules, a
    ''' base address whose path lacks a trailing slash loses its last segment when combined.
    ''' </summary>
    Public Shared Function PasswordReset(userName As String, url As String) As Structures.JobHelperResult
        Try
            Using client = New HttpClient()

                client.BaseAddress = New Uri(url)
                ' For a Structure, Nothing gives a default instance, so setting properties on it
                ' afterwards is valid.
                Dim resetModel As PasswordResetModel = Nothing
                resetModel.UserName = userName

                Dim request = New HttpRequestMessage(HttpMethod.Post, "passwordreset") With {
                    .Content = New StringContent(JsonConvert.SerializeObject(resetModel), Encoding.UTF8, "application/json")
                }

                ' .Result blocks the calling thread until the response arrives. Any exception,
                ' including an invalid url, ends in the Catch below.
                Dim response = client.SendAsync(request).Result
                ' On a failure status, an empty body falls back to the reason phrase. Otherwise
                ' the body is read as an ErrorResult JSON object, and if it does not parse, the
                ' Catch handles it.
                If Not response.IsSuccessStatusCode Then
                    Dim responseString As String = response.Content.ReadAsStringAsync().Result
                    If String.IsNullOrEmpty(responseString) Then
                        Return New Structures.JobHelperResult($"An error occurred while verifying your login: {response.ReasonPhrase}")
                    End If
                    Dim result = JsonConvert.DeserializeObject(Of ErrorResult)(responseString)
                    Return New Structures.JobHelperResult(result.ErrorMessage)
                End If
                Return New Structures.JobHelperResult

            End Using
        Catch ex As Exception
            Return New Structures.JobHelperResult($"An error occurred while resetting your password: {ex.Message}")

        End Try
    End Function

    ''' <summary>
    ''' The base address comes from the SECURITYWEBSERVICEURL field of the single Config row. A
    ''' failed read or a row count other than one is returned as a user message before any request
    ''' is sent.
    ''' </summary>
    Public Shared Function ChangeUserPassword(loginName As String, oldPassword As String, newPassword As String) As Structures.JobHelperResult
        Try
            Using client = New HttpClient()

                Dim webServerConfig As DAL.Framework.CacheItem = RENNONOR.DataLayer.Config.Get
                If Not webServerConfig.Success Then
                    Return New Structures.JobHelperResult(webServerConfig.UserErrorMessage)
                End If
                If Not webServerConfig.IsSingleRow Then
                    Return New Structures.JobHelperResult(webServerConfig.SingleRowUserDataErrorMessage)
                End If

                client.BaseAddress = New Uri(webServerConfig.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.SECURITYWEBSERVICEURL))

                Dim changeModel As PasswordChangeModel = Nothing
                changeModel.LoginName = loginName
                changeModel.OldPassword = oldPassword
                changeModel.NewPassword = newPassword

                Dim request = New HttpRequestMessage(HttpMethod.Post, "passwordchange") With {
                    .Content = New StringContent(JsonConvert.SerializeObject(changeModel), Encoding.UTF8, "application/json")
                }
                Dim response = client.SendAsync(request).Result
                If Not response.IsSuccessStatusCode Then
                    Dim responseString = response.Content.ReadAsStringAsync().Result
                    If String.IsNullOrEmpty(responseString) Then
                        Return New Structures.JobHelperResult($"An error occurred while verifying your login: {response.ReasonPhrase}")
                    End If
                    Dim result = JsonConvert.DeserializeObject(Of ErrorResult)(responseString)
                    Return New Structures.JobHelperResult(result.ErrorMessage)
                End If

                Return New Structures.JobHelperResult

            End Using
        Catch ex As Exception
            ' Unlike the other web calls, the exception message is returned without a prefix.
            Return New Structures.JobHelperResult(ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Posts the credentials, optional two factor details and the current process id to
    ''' "VerifyLogin". Failures come back as a VerifyLoginResult with ErrorMessage set and Success
    ''' left False.
    ''' </summary>
    Public Shared Function VerifyLogin(
        userName As String,
        password As String,
        deviceName As String,
        url As String,
        Optional twoFactorTypeID As Integer? = Nothing,
        Optional twoFactorAccessCode As String = Nothing,
        Optional isTrustDevice As Boolean = False
        ) As VerifyLoginResult
        Try
            Using client = New HttpClient()

                client.BaseAddress = New Uri(url)

                Dim loginModel As VerifyLoginModel = Nothing
                loginModel.UserName = userName
                loginModel.Password = password
                loginModel.DeviceName = deviceName
                loginModel.TwoFactorTypeID = twoFactorTypeID
                loginModel.TwoFactorAccessCode = twoFactorAccessCode
                loginModel.IsTrustDevice = isTrustDevice
                ' The current process id goes with the request. This is the process of the
                ' application running this code.
                loginModel.ProcessID = Process.GetCurrentProcess.Id

                Dim request = New HttpRequestMessage(HttpMethod.Post, "VerifyLogin") With {
                    .Content = New StringContent(JsonConvert.SerializeObject(loginModel), Encoding.UTF8, "application/json")
                }
                Dim response = client.SendAsync(request).Result

                If Not response.IsSuccessStatusCode Then
                    Dim responseString As String = response.Content.ReadAsStringAsync().Result
                    If String.IsNullOrEmpty(responseString) Then
                        Return New VerifyLoginResult With {
                            .ErrorMessage = $"An error occurred while verifying your login: {response.ReasonPhrase}"
                        }
                    End If

                    Dim result = JsonConvert.DeserializeObject(Of ErrorResult)(responseString)

                    Return New VerifyLoginResult With {
                        .ErrorMessage = result.ErrorMessage
                    }
                End If

                ' The successful reply is copied field by field into a new result with Success
                ' True. Any Success or ErrorMessage in the reply body is not carried over.
                Dim loginResult As VerifyLoginResult = JsonConvert.DeserializeObject(Of VerifyLoginResult)(response.Content.ReadAsStringAsync().Result)
                Return New VerifyLoginResult With {
                    .DBUserID = loginResult.DBUserID,
                    .Success = True,
                    .IsTwoFactorAccessCodeRequired = loginResult.IsTwoFactorAccessCodeRequired,
                    .IsTwoFactorAuthenticatorEmailSent = loginResult.IsTwoFactorAuthenticatorEmailSent,
                    .DefaultTwoFactorTypeID = loginResult.DefaultTwoFactorTypeID,
                    .TwoFactorExpiryDays = loginResult.TwoFactorExpiryDays,
                    .MaskedEmailAddress = loginResult.MaskedEmailAddress
                }

            End Using
        Catch ex As Exception
            Return New VerifyLoginResult With {
                .ErrorMessage = $"An error occurred while verifying your login:{vbCrLf}{vbCrLf}{ex.Message}"
            }

        End Try
    End Function

    ''' <summary>
    ''' Posts the user id, version numbers and login time to "VerifySession". A non-success status
    ''' is returned at once, while an exception causes one retry.
    ''' </summary>
    Public Shared Function VerifySession(
        securityWebServiceURL As String,
        dbUserID As Integer,
        majorVersion As Integer?,
        minorVersion As Integer?,
        buildVersion As Integer?,
        logInDateTime As Date?,
        Optional isRetry As Boolean = False
        ) As Structures.JobHelperResult
        Try
            Using client = New HttpClient()

                client.BaseAddress = New Uri(securityWebServiceURL)

                Dim sessionModel As VerifySessionModel = Nothing
                sessionModel.DBUserID = dbUserID
                sessionModel.MajorVersion = majorVersion
                sessionModel.MinorVersion = minorVersion
                sessionModel.BuildVersion = buildVersion
                sessionModel.LogInDateTime = logInDateTime

                Dim request = New HttpRequestMessage(HttpMethod.Post, "VerifySession") With {
                    .Content = New StringContent(JsonConvert.SerializeObject(sessionModel), Encoding.UTF8, "application/json")
                }
                Dim response = client.SendAsync(request).Result

                If Not response.IsSuccessStatusCode Then
                    Dim responseString As String = response.Content.ReadAsStringAsync().Result
                    If String.IsNullOrEmpty(responseString) Then
                        Return New Structures.JobHelperResult($"An error occurred while verifying your session: {response.ReasonPhrase}")
                    End If

                    Dim result = JsonConvert.DeserializeObject(Of ErrorResult)(responseString)

                    Return New Structures.JobHelperResult(result.ErrorMessage)
                End If

                Return New Structures.JobHelperResult

            End Using
        Catch ex As Exception
            ' The first exception waits three seconds and calls again with isRetry True. A second
            ' exception returns the fixed connection message, so there are at most two attempts.
            If Not isRetry Then
                Threading.Thread.Sleep(3000)
                Return VerifySession(securityWebServiceURL, dbUserID, majorVersion, minorVersion, buildVersion, logInDateTime, True)
            Else
                Return New Structures.JobHelperResult($"An error occurred while verifying your session: Could not connect to the Security Web Service")

            End If

        End Try
    End Function

    ''' <summary>
    ''' Asks the service to send an authenticator setup email for the given user. A Nothing id is
    ''' serialised as null.
    ''' </summary>
    Public Shared Function TwoFactorAuthenticatorRequest(
        dbUserID As Integer?,
        url As String
        ) As Structures.JobHelperResult
        Try
            Using client = New HttpClient()

                client.BaseAddress = New Uri(url)

                Dim authenticatorRequestModel As TwoFactorAuthenticatorRequestModel = Nothing
                authenticatorRequestModel.DBUserID = dbUserID

                Dim request = New HttpRequestMessage(HttpMethod.Post, "TwoFactorAuthenticatorRequest") With {
                    .Content = New StringContent(JsonConvert.SerializeObject(authenticatorRequestModel), Encoding.UTF8, "application/json")
                }
                Dim response = client.SendAsync(request).Result

                If Not response.IsSuccessStatusCode Then

                    Dim responseString As String = response.Content.ReadAsStringAsync().Result
                    If String.IsNullOrEmpty(responseString) Then
                        Return New Structures.JobHelperResult($"An error occurred while verifying your login: {response.ReasonPhrase}")
                    End If

                    Dim result = JsonConvert.DeserializeObject(Of ErrorResult)(responseString)

                    Return New Structures.JobHelperResult(result.ErrorMessage)

                End If

                Return New Structures.JobHelperResult

            End Using
        Catch ex As Exception
            Return New Structures.JobHelperResult($"An error occurred while requesting an Authenticator App Setup Email: {ex.Message}")

        End Try
    End Function

    ''' <summary>
    ''' Asks the service to issue an access code for the given user, using the same request and
    ''' error handling as TwoFactorAuthenticatorRequest.
    ''' </summary>
    Public Shared Function TwoFactorAccessCodeRequest(
        dbUserID As Integer?,
        url As String
        ) As Structures.JobHelperResult
        Try
            Using client = New HttpClient()

                client.BaseAddress = New Uri(url)

                Dim accessCodeRequestModel As TwoFactorAccessCodeRequestModel = Nothing
                accessCodeRequestModel.DBUserID = dbUserID

                Dim request = New HttpRequestMessage(HttpMethod.Post, "TwoFactorAccessCodeRequest") With {
                    .Content = New StringContent(JsonConvert.SerializeObject(accessCodeRequestModel), Encoding.UTF8, "application/json")
                }
                Dim response = client.SendAsync(request).Result

                If Not response.IsSuccessStatusCode Then

                    Dim responseString As String = response.Content.ReadAsStringAsync().Result
                    If String.IsNullOrEmpty(responseString) Then
                        Return New Structures.JobHelperResult($"An error occurred while verifying your login: {response.ReasonPhrase}")
                    End If

                    Dim result = JsonConvert.DeserializeObject(Of ErrorResult)(responseString)

                    Return New Structures.JobHelperResult(result.ErrorMessage)

                End If

                Return New Structures.JobHelperResult

            End Using
        Catch ex As Exception
            Return New Structures.JobHelperResult($"An error occurred while requesting an Access Code: {ex.Message}")

        End Try
    End Function

    ''' <summary>
    ''' Builds the authenticator enrolment data for one user: a QR code as a data URI and as PNG
    ''' bytes, plus the manual entry key. Failures are returned through ErrorMessage with the other
    ''' fields left empty.
    ''' </summary>
    Public Shared Function GetTwoFactorSetup(dbUserID As Integer?) As TwoFactorSetupInfo

        ' The key is read before the user row itself. A Nothing id, a failed read or an empty key
        ' column all return the not-configured message.
        Dim twoFactorSecretKey = GetTwoFactorSecretKey(dbUserID)

        If twoFactorSecretKey Is Nothing Then
            Return New TwoFactorSetupInfo With {
                .ErrorMessage = $"An error occurred while retrieving Two Factor Authentication Setup Code: Two Factor Secret Key is not configured"
            }
        End If

        Dim dbUser = RENNONOR.DataLayer.DBUser.Get(dbUserID)
        If Not dbUser.Success Then
            Return New TwoFactorSetupInfo With {
                .ErrorMessage = dbUser.UserErrorMessage
            }
        End If

        If Not dbUser.IsSingleRow Then
            Return New TwoFactorSetupInfo With {
                .ErrorMessage = dbUser.SingleRowDataErrorMessage
            }
        End If

        If twoFactorSecretKey Is Nothing Then
            Return New TwoFactorSetupInfo With {
                .ErrorMessage = dbUser.UserErrorMessage
            }
        End If

        ' The issuer title is the web app name for web users and the application name otherwise.
        ' The database name is appended when it differs from the namespace; for example, namespace
        ' "ns" on database "ns_test" gives "Title - NS_TEST".
        Dim title = If(dbUser.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser.Fields.ISWEBUSER), RENNONOR.WebAppDisplayName(dbUserID), RENNONOR.AppDisplayName)

        Dim dbDatabase = RENNONOR.DataLayer.DBConnection.AppDbCredentials.Database.ToUpper
        If Not RENNONOR.AppNamespace.ToUpper = dbDatabase Then
            title &= $" - {dbDatabase}"
        End If

        ' Google.Authenticator builds the code from the title as issuer, the composite user name
        ' as account, and the stored key. The key is given as plain text (base32 flag False) with
        ' 3 pixels per QR module.
        Dim generatedCode As SetupCode = (New TwoFactorAuthenticator).GenerateSetupCode(title, dbUser.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser.Fields.COMPOSITEUSERNAME), twoFactorSecretKey, False, 3)

        If generatedCode Is Nothing Then
            Return New TwoFactorSetupInfo With {
                .ErrorMessage = $"An error occurred while retrieving Two Factor Authentication Setup Code"
            }
        End If

        ' QrCodeSetupImageUrl is a PNG data URI. It is kept as it is for QRCodeBase64, and for
        ' QRCode its prefix is removed and the rest decoded to bytes, which become the email
        ' attachment.
        Return New TwoFactorSetupInfo With {
            .QRCodeBase64 = generatedCode.QrCodeSetupImageUrl,
            .QRCode = Convert.FromBase64String(generatedCode.QrCodeSetupImageUrl.Replace("data:image/png;base64,", "")),
            .ManualEntryKey = generatedCode.ManualEntryKey
        }

    End Function

    ''' <summary>
    ''' Checks a submitted two factor code. Type 2 is validated against the user's authenticator
    ''' secret, type 1 through the DBUser_TwoFactorAccessCode procedure, and any other value,
    ''' including Nothing, is rejected.
    ''' </summary>
    Public Shared Function ValidateTwoFactorAccessCode(
        twoFactorTypeID As Integer?,
        dbUserID As Integer?,
        twoFactorAccessCode As String
        ) As Structures.JobHelperResult

        Dim title As String = "Two Factor Authentication failed"

        ' With a Nothing type, the comparison yields Nothing, which If treats as False, so a
        ' missing type reaches the final Else.
        If twoFactorTypeID = 2 Then
            Dim twoFactorSecretKey As String = GetTwoFactorSecretKey(dbUserID)
            If String.IsNullOrEmpty(twoFactorSecretKey) Then
                Return New Structures.JobHelperResult("The Authenticator Access Code could not be validated: Two Factor Secret Key is not configured")
            End If
            ' Spaces are removed first, so "123 456" is checked as "123456". The key is passed
            ' with the base32 flag False, matching GetTwoFactorSetup.
            If Not (New TwoFactorAuthenticator).ValidateTwoFactorPIN(twoFactorSecretKey, twoFactorAccessCode.Replace(" ", ""), False) Then
                Return New Structures.JobHelperResult("The Authenticator Access Code is incorrect")
            End If
        ElseIf twoFactorTypeID = 1 Then
            ' The user id is passed twice, once as the user and once in the last argument.
            Dim result As DAL.Framework.ProcResult = RENNONOR.DataLayer.DBUser_TwoFactorAccessCode.Execute(dbUserID, twoFactorAccessCode, dbUserID)
            If Not result.Success Then
                Return New Structures.JobHelperResult(result.UserErrorMessage(title))
            End If
        Else
            Return New Structures.JobHelperResult("Two Factor Authentication could not be validated, please select a Two Factor Autentication Type")
        End If

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Returns the stored secret key, or Nothing when the id is Nothing or the read fails. Callers
    ''' treat Nothing as a key that is not configured.
    ''' </summary>
    Private Shared Function GetTwoFactorSecretKey(dbUserID As Integer?) As String
        If dbUserID Is Nothing Then Return Nothing

        Dim dbUser = RENNONOR.DataLayer.DBUser.Get(dbUserID)
        If Not dbUser.Success Then
            Return Nothing
        End If

        Return dbUser.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser.Fields.TWOFACTORSECRETKEY)
    End Function

    ''' <summary>
    ''' Emails the user name and temporary password in an HTML body through the given remote server.
    ''' The info line is written only after a successful send.
    ''' </summary>
    Public Shared Function SendEmail_TemporaryPassword(
        emailRemoteServerID As Integer?,
        compositeUserName As String,
        displayName As String,
        emailAddress As String,
        temporaryPassword As String,
        AddInfo As Action(Of String, Boolean)
        ) As Structures.JobHelperResult

        Dim mailHelper As New EmailHelper(emailRemoteServerID)
        mailHelper.Subject = $"Your {RENNONOR.AppDisplayName} login details"
        mailHelper.Body = "<p><font face='Arial' size='2'>" &
                           $"Please log in to <b>{RENNONOR.AppDisplayName}</b> with your username and this temporary password. You will be required to change your password on first login.</p>" &
                           "<p>Your login details are:</p><ul>" &
                           $"<li>Username: {compositeUserName}</li>" &
                           $"<li>Password: {temporaryPassword}</li>" &
                           "</ul></font>"
        mailHelper.AddRecipient(emailAddress, displayName)
        Dim result As Structures.JobHelperResult = mailHelper.Send(True)
        If result.IsCriticalError Then
            Return result
        End If

        AddInfo.Invoke($"The temporary password for user {compositeUserName} has been emailed to {emailAddress}", False)

        Return New Structures.JobHelperResult

    End Function

    Public Shared Function SendEmail_WebPasswordReset(
        emailRemoteServerID As Integer?,
        dbUserID As Integer,
        displayName As String,
        emailAddress As String,
        compositeUserName As String,
        validationCode As String,
        isWebPasswordResetRequest As Boolean,
        AddInfo As Action(Of String, Boolean)
        ) As Structures.JobHelperResult

        Dim title = RENNONOR.WebAppDisplayName(dbUserID)
        ' The composite user name is URL-encoded, so "a b" becomes "a+b", while the validation
        ' code is inserted as it is.
        Dim passwordResetURL = $"{WebHelper.BaseAddress}/base/VerifyPasswordReset?u={System.Web.HttpUtility.UrlEncode(compositeUserName)}&v={validationCode}"

        Dim mailHelper As New EmailHelper(emailRemoteServerID)
        mailHelper.Subject = $"Your {title} password reset request"
        mailHelper.Body = "<p><font face='Arial' size='2'>" &
                           $"<p>{displayName},</p>" &
                           $"You can reset your {title} password by clicking the link below:</p>" &
                           $"<p><a href=""{passwordResetURL}"">{passwordResetURL}</a></p>" &
                           "<p>(If you cannot click this link, please copy and paste it into your browser's address bar.)</p>" &
                           If(isWebPasswordResetRequest, $"<p>If you didn’t ask to change your {title} password, please ignore this message.</p>", "") &
                           "<p>Thanks,</p>" &
                           $"<p>The {title} team</p></font>"
        mailHelper.AddRecipient(emailAddress, displayName)
        Dim result As Structures.JobHelperResult = mailHelper.Send(True)
        If result.IsCriticalError Then
            Return result
        End If

        AddInfo.Invoke($"The password reset link for user {compositeUserName} has been emailed to {emailAddress}", False)

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Sending is handed to CustomSV.SendEmail_WebEmailVerify by user id. The address and name
    ''' given here are used only in the info line.
    ''' </summary>
    Public Shared Function SendEmail_Verify(
        dbUserID As Integer,
        emailAddress As String,
        compositeUserName As String,
        AddInfo As Action(Of String, Boolean)
        ) As Structures.JobHelperResult

        Dim result As Structures.JobHelperResult = CustomSV.SendEmail_WebEmailVerify(dbUserID)
        If result.IsCriticalError Then
            Return result
        End If

        AddInfo.Invoke($"The email verification link for user {compositeUserName} has been emailed to {emailAddress}", False)

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Reads the user and Config, builds the setup through GetTwoFactorSetup, and emails the manual
    ''' key with the QR image attached. It then records the send through
    ''' DBUser_TwoFactorAuthenticatorEmailSent. Read and send failures carry errorPrefix, while
    ''' setup and record failures do not.
    ''' </summary>
    Public Shared Function SendEmail_TwoFactorAuthenicatorApp(dbUserID As Integer?) As Structures.JobHelperResult

        'Cannot use a generic error message here as this method is called from Job_SecurityMaintenance

        Dim errorPrefix = $"An error occurred while requesting a Two Factor Authenticator App setup email"

        Dim dbUser = RENNONOR.DataLayer.DBUser.Get(dbUserID)
        If Not dbUser.Success Then
            Return New Structures.JobHelperResult(dbUser.UserErrorMessage, Nothing, False, Nothing, errorPrefix)
        End If
        If Not dbUser.IsSingleRow Then
            Return New Structures.JobHelperResult(dbUser.SingleRowDataErrorMessage, Nothing, False, Nothing, errorPrefix)
        End If

        Dim compositeUserName As String = dbUser.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser.Fields.COMPOSITEUSERNAME)
        Dim displayName As String = dbUser.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser.Fields.DISPLAYNAME)
        Dim emailAddress As String = dbUser.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser.Fields.EMAILADDRESS)
        Dim emailRemoteServerID As Integer? = dbUser.Data.Rows(0).Field(Of Integer?)(DAL.Silos.DBUser.Fields.EMAILREMOTESERVERID)

        Dim config As DAL.Framework.CacheItem = RENNONOR.DataLayer.Config.Get
        If Not config.Success Then
            Return New Structures.JobHelperResult(config.UserErrorMessage, Nothing, False, Nothing, errorPrefix)
        End If
        If Not config.IsSingleRow Then
            Return New Structures.JobHelperResult(config.SingleRowDataErrorMessage, Nothing, False, Nothing, errorPrefix)
        End If

        Dim title = If(dbUser.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser.Fields.ISWEBUSER), RENNONOR.WebAppDisplayName(dbUserID), RENNONOR.AppDisplayName)

        Dim result As Structures.JobHelperResult
        Dim procResult As DAL.Framework.ProcResult

        Dim setupInfo As TwoFactorSetupInfo = GetTwoFactorSetup(dbUserID)
        If setupInfo.ErrorMessage IsNot Nothing Then
            Return New Structures.JobHelperResult(setupInfo.ErrorMessage)
        End If

        Dim mailHelper As New EmailHelper(emailRemoteServerID)
        mailHelper.Subject = $"{title} Two Factor Authentication Setup"

        mailHelper.Body = "<p><font face='Arial' size='2'>" &
                           $"<p>{displayName},</p>" &
                           $"<p>Two factor authentication has been enabled on your {title} account.</p>" &
                           $"<p>You can set this up by opening your chosen authenticator app (e.g. {RENNONOR.AuthenticatorAppName}) and adding a new account using the attached QR code.</p>" &
                           "<p>If you are unable to scan the QR code, you can copy and paste the code below:</p>" &
                           $"<p>{setupInfo.ManualEntryKey}</p></font>"

        mailHelper.AddAttachment("QR.png", setupInfo.QRCode)
        mailHelper.AddRecipient(emailAddress, displayName)

        result = mailHelper.Send(True)
        If result.IsCriticalError Then
            Return New Structures.JobHelperResult(result, errorPrefix)
        End If

        ' The sent flag is written only after a successful send. A failed send leaves the user
        ' pending for the next run.
        procResult = RENNONOR.DataLayer.DBUser_TwoFactorAuthenticatorEmailSent.Execute(dbUserID)
        If Not procResult.Success Then
            Return New Structures.JobHelperResult(procResult.ExtendedErrorMessage)
        End If

        Return New Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' Has the DBUser_TwoFactorAccessCodeRequest procedure issue a code, then reads the user row to
    ''' get that code and emails it with the expiry in minutes from Config.
    ''' </summary>
    Public Shared Function SendEmail_TwoFactorAccessCodeRequest(dbUserID As Integer?) As Structures.JobHelperResult

        'Cannot use a generic error message here as this method is called from Job_SecurityMaintenance

        Dim errorPrefix = $"An error occurred while requesting an access code"
        Dim errorMessage = "Your access code could not be sent"

        ' The procedure runs before the user is read, because the code emailed below is read back
        ' from the user row it updates.
        Dim result As DAL.Framework.ProcResult = RENNONOR.DataLayer.DBUser_TwoFactorAccessCodeRequest.Execute(dbUserID)
        If Not result.Success Then
            Return New Structures.JobHelperResult(result, errorPrefix, errorMessage)
        End If

        Dim dbUser = RENNONOR.DataLayer.DBUser.Get(dbUserID)
        If Not dbUser.Success Then
            Return New Structures.JobHelperResult(dbUser, False, False, errorPrefix)
        End If
        If Not dbUser.IsSingleRow Then
            Return New Structures.JobHelperResult(dbUser, True, False, errorPrefix)
        End If

        Dim isWebUser = dbUser.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser.Fields.ISWEBUSER)
        Dim displayName As String = dbUser.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser.Fields.DISPLAYNAME)
        Dim emailAddress As String = dbUser.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser.Fields.EMAILADDRESS)
        Dim twoFactorAccessCode As String = dbUser.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser.Fields.TWOFACTORACCESSCODE)

        Dim config As DAL.Framework.CacheItem = RENNONOR.DataLayer.Config.Get
        If Not config.Success Then
            Return New Structures.JobHelperResult(config, False, False, errorPrefix)
        End If
        If Not config.IsSingleRow Then
            Return New Structures.JobHelperResult(config, True, False, errorPrefix)
        End If

        Dim accessCodeExpiry As Integer? = config.Data.Rows(0).Field(Of Integer?)(DAL.Silos.Config.Fields.TWOFACTORACCESSCODEEXPIRYMINS)
        Dim title = If(isWebUser, RENNONOR.WebAppDisplayName(dbUserID), RENNONOR.AppDisplayName)

        ' No remote server id is passed here, unlike the other user emails.
        Dim mailHelper As New EmailHelper
        mailHelper.Subject = $"{title} Access Code"
        mailHelper.Body = "<p><font face='Arial' size='2'>" &
                           $"<p>{displayName},</p>" &
                           $"<p>Please log in using the following access code:</p>" &
                           $"<p><font face='Arial' size='4'><b>{twoFactorAccessCode}</b></font></p>" &
                           $"<p>This code will expire in {accessCodeExpiry} minutes.</p></font>"
        mailHelper.AddRecipient(emailAddress, displayName)
        Dim sendResult As Structures.JobHelperResult = mailHelper.Send(True)
        If sendResult.IsCriticalError Then
            Return New Structures.JobHelperResult(sendResult, errorPrefix)
        End If

        Return New Structures.JobHelperResult
    End Function

    ''' <summary>
    ''' Tells the user the account was made inactive, sending through the user's remote server, and
    ''' reports the send through AddInfo after it succeeds.
    ''' </summary>
    Public Shared Function SendEmail_BlockedUserAlert(
        emailRemoteServerID As Integer?,
        displayName As String,
        emailAddress As String,
        userName As String,
        AddInfo As Action(Of String, Boolean)
        ) As Structures.JobHelperResult

        Dim mailHelper As New EmailHelper(emailRemoteServerID)
        mailHelper.Subject = $"Your {RENNONOR.AppDisplayName} account has been made inactive"
        mailHelper.Body = "<p><font face='Arial' size='2'>" &
                           $"<p>{displayName},</p>" &
                           $"<p>Your {RENNONOR.AppDisplayName} account has been made inactive due to unusual activity.</p>" &
                           $"<p>Please contact your administrator to reactivate your account.</p>" &
                           "<p>Thanks,</p>" &
                           $"<p>The {RENNONOR.AppDisplayName} team</p></font>"
        mailHelper.AddRecipient(emailAddress, displayName)
        Dim result As Structures.JobHelperResult = mailHelper.Send(True)
        If result.IsCriticalError Then
            Return result
        End If

        AddInfo.Invoke($"The unauthorised account notification email for user {userName} has been emailed to {emailAddress}", False)

        Return New Structures.JobHelperResult

    End Function

    ''' <summary>
    ''' Builds an HTML report of the flagged sessions and the user's authorised application
    ''' sessions, and sends it to RENNONOR.AlertEmailAddress. The count line is always included; the
    ''' authorised session table is only added when there are rows.
    ''' </summary>
    Public Shared Function SendEmail_BlockedAdminAlert(
        userName As String,
        sqlAccessData As DataTable,
        loginSessionData As DataTable
        ) As Structures.JobHelperResult

        Dim errorMessage As New StringBuilder

        errorMessage.Append($"<p>The following account has been unauthorised due to unusual activity, i.e. accessing SQL Server Database not via {RENNONOR.AppDisplayName}:</p>" &
                            "<ul>" &
                            $"	<li>Username: {userName}</li>" &
                            "</ul>" &
                            $"<p style=""font-size:8pt;font-weight:700;"">{sqlAccessData.Rows.Count} Unauthorised Non-{RENNONOR.AppDisplayName} Session(s)</p>" &
                            "<table style=""font-size:8pt; font-family:Arial; border-spacing:20px;"">" &
                            "	<tr>" &
                            "		<th style=""text-align: left"">App</th>" &
                            "		<th style=""text-align: left"">Machine</th>" &
                            "		<th style=""text-align: left"">Login Date/Time</th>" &
                            "		<th style=""text-align: left"">SessionID</th>" &
                            "		<th style=""text-align: left"">ProcessID</th>" &
                            "	</tr>")

        ' Each flagged session becomes one row of the first table, with the same five columns as
        ' the text report in ValidateSQLSessions.
        For Each r As DataRow In sqlAccessData.Rows
            errorMessage.Append("<tr>" &
                                $"<td>{r.Field(Of String)(DAL.Silos.SQLAccess.Fields.APPNAME)}</td>" &
                                $"<td>{r.Field(Of String)(DAL.Silos.SQLAccess.Fields.MACHINENAME)}</td>" &
                                $"<td>{r.Field(Of Date?)(DAL.Silos.SQLAccess.Fields.LOGINDATETIME)}</td>" &
                                $"<td>{r.Field(Of Short?)(DAL.Silos.SQLAccess.Fields.SQLSESSIONID)}</td>" &
                                $"<td>{r.Field(Of Integer?)(DAL.Silos.SQLAccess.Fields.PROCESSID)}</td>" &
                                "</tr>")
        Next

        errorMessage.Append("</table>")

        errorMessage.Append("<br>")

        errorMessage.Append($"<p style=""font-size:8pt;font-weight:700;"">{loginSessionData.Rows.Count} Authorised {RENNONOR.AppDisplayName} Session(s)</p>")
        If GeneralHelpers.IsNotEmpty(loginSessionData) Then
            errorMessage.Append("<table style=""font-size:8pt; font-family:Arial; border-spacing:20px;"">" &
                                "	<tr>" &
                                "		<th style=""text-align: left"">SessionID</th>" &
                                "		<th style=""text-align: left"">ProcessID</th>" &
                                "		<th style=""text-align: left"">Login Date/Time</th>" &
                                "	</tr>"
            )
            For Each r As DataRow In loginSessionData.Rows
                errorMessage.Append("<tr>" &
                                    $"<td>{r.Field(Of Integer?)(DAL.Silos.LoginSession.Fields.SESSIONID)}</td>" &
                                    $"<td>{r.Field(Of Integer?)(DAL.Silos.LoginSession.Fields.PROCESSID)}</td>" &
                                    $"<td>{r.Field(Of Date?)(DAL.Silos.LoginSession.Fields.ADDEDDATETIME)}</td>" &
                                    "</tr>"
                )
            Next
            errorMessage.Append("</table>")
        End If

        ' The alert uses EmailHelper's default constructor and a recipient with no display name.
        ' The send result is returned to the caller unchanged.
        Dim mailHelper As New EmailHelper With {
            .Subject = $"Unauthorised due to unusual activity - {userName}",
            .Body = errorMessage.ToString
        }
        mailHelper.AddRecipient(RENNONOR.AlertEmailAddress)
        Return mailHelper.Send(True)

    End Function

    ''' <summary>
    ''' Wraps a name in square brackets and doubles any closing bracket. For example, "a]b" becomes
    ''' "[a]]b]", and Nothing becomes "[]".
    ''' </summary>
    Private Shared Function QuoteSqlName(name As String) As String
        Return $"[{If(name, "").Replace("]", "]]")}]"
    End Function

    ''' <summary>
    ''' Doubles single quotes for use inside a quoted SQL literal. For example, "O'Neil" becomes
    ''' "O''Neil", and Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function EscapeSqlLiteral(value As String) As String
        Return If(value, "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' JSON body for the "passwordreset" request. Newtonsoft serialises the property under its own
    ''' name.
    ''' </summary>
    Public Structure PasswordResetModel

        Property UserName As String

    End Structure

    Public Structure PasswordChangeModel

        Property LoginName As String

        Property OldPassword As String

        Property NewPassword As String

    End Structure

    ''' <summary>
    ''' JSON body for "VerifySession". Nullable members left as Nothing are sent as null.
    ''' </summary>
    Public Structure VerifySessionModel
        Property DBUserID As Integer?
        Property MajorVersion As Integer?
        Property MinorVersion As Integer?
        Property BuildVersion As Integer?
        Property LogInDateTime As Date?

    End Structure

    ''' <summary>
    ''' JSON body for "VerifyLogin". ProcessID is filled from the calling process by VerifyLogin.
    ''' </summary>
    Public Structure VerifyLoginModel

        Property UserName As String

        Property Password As String

        Property TwoFactorTypeID As Integer?
        Property TwoFactorAccessCode As String
        Property ProcessID As Integer
        Property DeviceName As String
        Property IsTrustDevice As Boolean

    End Structure

    ''' <summary>
    ''' Serves both as the shape of the service's success reply and as the value VerifyLogin
    ''' returns. Success and ErrorMessage are set locally.
    ''' </summary>
    Public Structure VerifyLoginResult

        Property DBUserID As Integer?
        Property Success As Boolean
        Property DefaultTwoFactorTypeID As Integer?
        Property IsTwoFactorAccessCodeRequired As Boolean
        Property TwoFactorExpiryDays As Integer?
        Property IsTwoFactorAuthenticatorEmailSent As Boolean
        Property MaskedEmailAddress As String
        Property ErrorMessage As String

    End Structure

    Public Structure TwoFactorAuthenticatorRequestModel

        Property DBUserID As Integer?

    End Structure

    Public Structure TwoFactorAccessCodeRequestModel

        Property DBUserID As Integer?

    End Structure

    ''' <summary>
    ''' Result of GetTwoFactorSetup. A non-Nothing ErrorMessage marks failure, and
    ''' SendEmail_TwoFactorAuthenicatorApp checks it before using the other fields.
    ''' </summary>
    Public Structure TwoFactorSetupInfo

        Property QRCode As Byte()
        Property QRCodeBase64 As String
        Property ManualEntryKey As String
        Property ErrorMessage As String

    End Structure

    ''' <summary>
    ''' Shape expected in the body of a failed service response. Each web call returns its
    ''' ErrorMessage as the failure text.
    ''' </summary>
    Public Structure ErrorResult
        Property ErrorMessage As String
    End Structure

End Class

End Namespace
