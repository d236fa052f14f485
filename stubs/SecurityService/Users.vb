' The Security web service stand-in's reads and writes of the TELRAREL database's users (PostgreSQL,
' through Npgsql). Passwords are checked and changed by the database's own procedures
' (usp_Permissions_ProcessDBUser_CheckPassword, usp_Permissions_SaveDBUserPassword); a refusal they
' raise ("* message") goes back to the program as the service's error message. Every value goes in
' as a parameter.
Imports Google.Authenticator
Imports Npgsql

Public Class UserRow
    Public Property DBUserID As Integer
    Public Property UserName As String
    Public Property IsActive As Boolean
    Public Property EmailAddress As String
    Public Property HasTwoFactor As Boolean
    Public Property TwoFactorSecretKey As String
End Class

Public Class Users

    Private ReadOnly _connectionString As String

    Public Sub New(connectionString As String)
        _connectionString = connectionString
    End Sub

    ''' <summary>
    ''' The active user with this name and password; a refusal (wrong password, unknown or inactive
    ''' user) throws with the database's message.
    ''' </summary>
    Public Function CheckPassword(userName As String, password As String) As UserRow
        Dim dbUserID As Integer = Scalar(Of Integer)(
            "SELECT dbuserid FROM usp_permissions_processdbuser_checkpassword(p_username => @u, p_userpassword => @p)",
            New NpgsqlParameter("u", If(userName, "")), New NpgsqlParameter("p", If(password, "")))
        Return FindByID(dbUserID)
    End Function

    Public Function FindByUserName(userName As String) As UserRow
        Return FindByID(Scalar(Of Integer?)("SELECT dbuserid FROM usp_permissions_getdbuser_byusername(p_username => @u)", New NpgsqlParameter("u", userName)))
    End Function

    Public Function FindByID(dbUserID As Integer?) As UserRow
        If Not dbUserID.HasValue Then Return Nothing
        Using conn As New NpgsqlConnection(_connectionString)
            conn.Open()
            Using cmd As New NpgsqlCommand("SELECT dbuserid, username, isactive, emailaddress, hastwofactor, twofactorsecretkey FROM usp_permissions_getdbuser(p_dbuserid => @id)", conn)
                cmd.Parameters.AddWithValue("id", dbUserID.Value)
                Using r = cmd.ExecuteReader()
                    If Not r.Read() Then Return Nothing
                    Return New UserRow With {
                        .DBUserID = r.GetInt32(0),
                        .UserName = r.GetString(1),
                        .IsActive = Not r.IsDBNull(2) AndAlso r.GetBoolean(2),
                        .EmailAddress = If(r.IsDBNull(3), Nothing, r.GetString(3)),
                        .HasTwoFactor = Not r.IsDBNull(4) AndAlso r.GetBoolean(4),
                        .TwoFactorSecretKey = If(r.IsDBNull(5), Nothing, r.GetString(5))
                    }
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The database's rules apply (length, recent passwords, changes a day).
    ''' </summary>
    Public Sub SavePassword(dbUserID As Integer, password As String)
        Execute("SELECT FROM usp_permissions_savedbuserpassword(p_dbuserid => @id, p_userpassword => @p, p_webuid => @id)",
                New NpgsqlParameter("id", dbUserID), New NpgsqlParameter("p", password))
    End Sub

    ''' <summary>
    ''' Records the signed-in session (usp_Permissions_ProcessLogin).
    ''' </summary>
    Public Sub RecordLogin(dbUserID As Integer, processID As Integer?, machineName As String)
        Execute("SELECT FROM usp_permissions_processlogin(p_dbuserid => @id, p_processid => @pid, p_machinename => @m, p_appname => 'TELRAREL')",
                New NpgsqlParameter("id", dbUserID), New NpgsqlParameter("pid", If(CObj(processID), DBNull.Value)), New NpgsqlParameter("m", If(CObj(machineName), DBNull.Value)))
    End Sub

    ''' <summary>
    ''' The reason the user's session has ended (a forced log out), or Nothing while it holds.
    ''' </summary>
    Public Function ForcedLogOutNotes(dbUserID As Integer) As String
        Using conn As New NpgsqlConnection(_connectionString)
            conn.Open()
            Using cmd As New NpgsqlCommand("SELECT forcedlogoutdatetime, logoutnotes FROM usp_permissions_getdbuser_forcedlogout(p_dbuserid => @id)", conn)
                cmd.Parameters.AddWithValue("id", dbUserID)
                Using r = cmd.ExecuteReader()
                    If Not r.Read() OrElse r.IsDBNull(0) Then Return Nothing
                    Return If(r.IsDBNull(1), "You have been logged out", r.GetString(1))
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A temporary password, which the sign-in accepts until the user sets a new one; the security
    ''' job emails it.
    ''' </summary>
    Public Sub RequestPasswordReset(dbUserID As Integer)
        Execute("UPDATE dbuser SET temporarypassword = @t WHERE dbuserid = @id",
                New NpgsqlParameter("t", RandomCode(10, "ABCDEFGHJKLMNPQRSTUVWXYZabcdefghijkmnpqrstuvwxyz23456789")), New NpgsqlParameter("id", dbUserID))
    End Sub

    ''' <summary>
    ''' Gives the user an authenticator secret if it has none; the security job emails the setup code.
    ''' </summary>
    Public Sub RequestAuthenticatorEmail(dbUserID As Integer)
        Execute("UPDATE dbuser SET twofactorsecretkey = @k WHERE dbuserid = @id AND twofactorsecretkey IS NULL",
                New NpgsqlParameter("k", RandomCode(20, "ABCDEFGHIJKLMNOPQRSTUVWXYZ234567")), New NpgsqlParameter("id", dbUserID))
    End Sub

    ''' <summary>
    ''' A new six-digit access code, valid for Config's TWOFACTORACCESSCODEEXPIRYMINS.
    ''' </summary>
    Public Sub IssueAccessCode(dbUserID As Integer)
        Execute("UPDATE dbuser SET twofactoraccesscode = @code, twofactoraccesscodedatetime = localtimestamp WHERE dbuserid = @id",
                New NpgsqlParameter("code", RandomCode(6, "0123456789")), New NpgsqlParameter("id", dbUserID))
    End Sub

    ''' <summary>
    ''' Type 2 is a code from the authenticator app, checked against the user's secret key as
    ''' SecurityHelper checks it (the key as plain text); type 1 is the emailed code, used up once it
    ''' matches within its time.
    ''' </summary>
    Public Function IsAccessCode(user As UserRow, twoFactorTypeID As Integer?, accessCode As String) As Boolean
        accessCode = accessCode.Replace(" ", "")
        If twoFactorTypeID = 2 Then
            If String.IsNullOrEmpty(user.TwoFactorSecretKey) Then Return False
            Return New TwoFactorAuthenticator().ValidateTwoFactorPIN(user.TwoFactorSecretKey, accessCode, False)
        ElseIf twoFactorTypeID = 1 Then
            Return Scalar(Of Integer)(
                "UPDATE dbuser u SET twofactoraccesscode = NULL WHERE u.dbuserid = @id AND u.twofactoraccesscode = @code " &
                "AND u.twofactoraccesscodedatetime + make_interval(mins => COALESCE((SELECT c.twofactoraccesscodeexpirymins FROM config c ORDER BY c.configid LIMIT 1), 10)) > localtimestamp " &
                "RETURNING 1",
                New NpgsqlParameter("id", user.DBUserID), New NpgsqlParameter("code", accessCode)) = 1
        End If
        Return False
    End Function

#Region "Database"

    ''' <summary>
    ''' The web site's reload: its active help texts, or its tax return question captions, read afresh
    ''' from the database; the answer says how many it now shows.
    ''' </summary>
    Public Function WebTexts(isHelpText As Boolean) As Newtonsoft.Json.Linq.JObject
        Dim texts As New Dictionary(Of Integer, String)
        Using conn As New NpgsqlConnection(_connectionString)
            conn.Open()
            Using cmd As New NpgsqlCommand(If(isHelpText, "SELECT helptextid, helptext FROM helptext WHERE isactive", "SELECT taxreturntypecaptionid, caption FROM taxreturntypecaption"), conn)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        texts(r.GetInt32(0)) = If(r.IsDBNull(1), "", r.GetString(1))
                    End While
                End Using
            End Using
        End Using
        Return New Newtonsoft.Json.Linq.JObject(New Newtonsoft.Json.Linq.JProperty(If(isHelpText, "HelpTexts", "Captions"), texts.Count))
    End Function

    Private Shared Function RandomCode(length As Integer, characters As String) As String
        Dim bytes(length - 1) As Byte
        Using rng = Security.Cryptography.RandomNumberGenerator.Create()
            rng.GetBytes(bytes)
        End Using
        Return New String(bytes.Select(Function(b) characters(b Mod characters.Length)).ToArray())
    End Function

    Private Function Scalar(Of T)(sql As String, ParamArray parameters As NpgsqlParameter()) As T
        Using conn As New NpgsqlConnection(_connectionString)
            conn.Open()
            Using cmd As New NpgsqlCommand(sql, conn)
                cmd.Parameters.AddRange(parameters)
                Dim value As Object = Refused(Function() cmd.ExecuteScalar())
                Return If(value Is Nothing OrElse TypeOf value Is DBNull, Nothing, CType(value, T))
            End Using
        End Using
    End Function

    Private Sub Execute(sql As String, ParamArray parameters As NpgsqlParameter())
        Using conn As New NpgsqlConnection(_connectionString)
            conn.Open()
            Using cmd As New NpgsqlCommand(sql, conn)
                cmd.Parameters.AddRange(parameters)
                Refused(Function() cmd.ExecuteNonQuery())
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' A procedure's refusal ("* message") becomes the service's refusal with that message.
    ''' </summary>
    Private Shared Function Refused(Of T)(run As Func(Of T)) As T
        Try
            Return run()
        Catch ex As PostgresException When ex.MessageText.StartsWith("*")
            Throw New Refusal(ex.MessageText.TrimStart("*"c, " "c))
        End Try
    End Function

#End Region

End Class
