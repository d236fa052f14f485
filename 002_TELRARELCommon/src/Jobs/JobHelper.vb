Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Jobs
    ''' <summary>
    ''' The database administration steps of the backup and timeout jobs: .bak backups, the removal
    ''' of old backup files and the Azure service level. They are SQL Server (Transact-SQL) commands;
    ''' a server that does not know them returns the error as a critical error.
    ''' Job parameters (PARAMETERTEXT "@Name = value"): @BackupFolder, @RetentionDays.
    ''' </summary>
    Public Class JobHelper

        Private ReadOnly _dbScheduleJobDataRow As DataRow
        Private ReadOnly _appDbService As AppDBService
        ''' <summary>
        ''' The source and target credentials may be Nothing. BAKBackup falls back in order: source,
        ''' then target, then the application database.
        ''' </summary>
        Private ReadOnly _fromAppDBCredentials As AppDBCredentials
        Private ReadOnly _toAppDBCredentials As AppDBCredentials

        ''' <summary>
        ''' This default is not currently used, because the Integer.TryParse call below overwrites
        ''' retentionDays on every path.
        ''' </summary>
        Private Const DEFAULT_RETENTION_DAYS As Integer = 7

        Public Sub New(dbScheduleJobDataRow As DataRow, appDbService As AppDBService, fromAppDBCredentials As AppDBCredentials, toAppDBCredentials As AppDBCredentials)
            _dbScheduleJobDataRow = dbScheduleJobDataRow
            _appDbService = appDbService
            _fromAppDBCredentials = fromAppDBCredentials
            _toAppDBCredentials = toAppDBCredentials
        End Sub

#Region "Backups"

        ''' <summary>
        ''' BACKUP DATABASE of the source database (the target's when none is given) to
        ''' {BackupFolder}\{database}_{yyyyMMdd_HHmmss}.bak.
        ''' </summary>
        Public Function BAKBackup(addInfo As Action(Of String, Boolean, Boolean), Optional isCopyOnly As Boolean = False) As JobHelperResult
            Dim credentials = If(_fromAppDBCredentials, If(_toAppDBCredentials, _appDbService.DBConnection.AppDbCredentials))
            ' A missing BackupFolder leaves a bare file name with no folder. For example, folder
            ' D:\Bak and database Sales give D:\Bak\Sales_yyyyMMdd_HHmmss.bak, using the local
            ' time of this process.
            Dim fileName As String = IO.Path.Combine(If(Parameter("BackupFolder"), ""), $"{credentials.Database}_{Date.Now:yyyyMMdd_HHmmss}.bak")
            addInfo?.Invoke($"Backing up {credentials.Database} to {fileName} ...", True, False)
            ' A database name cannot be a SQL parameter, so it is bracket-quoted into the text
            ' while the file name stays a parameter. COPY_ONLY leaves the server's regular backup
            ' sequence untouched. BACKUP TO DISK writes to a path on the database server.
            Dim sql As String = $"BACKUP DATABASE {QuoteName(credentials.Database)} TO DISK = @FileName WITH INIT{If(isCopyOnly, ", COPY_ONLY", "")}"
            ' The timeout allows up to 3600 seconds for large databases.
            Return Execute(credentials, sql, 3600, New SqlParameter("@FileName", fileName))
        End Function

        ''' <summary>
        ''' Deletes the .bak files in @BackupFolder older than @RetentionDays (7 by default).
        ''' </summary>
        Public Function ManageBackups(addInfo As Action(Of String, Boolean, Boolean)) As JobHelperResult
            Dim folder As String = Parameter("BackupFolder")
            ' The folder is checked with local file I/O, so it must be reachable under the same
            ' path from this process as the one BAKBackup's server writes to.
            If String.IsNullOrEmpty(folder) OrElse Not IO.Directory.Exists(folder) Then
                Return New JobHelperResult($"The backup folder '{folder}' could not be found")
            End If
            Dim retentionDays As Integer = DEFAULT_RETENTION_DAYS
            Integer.TryParse(Parameter("RetentionDays"), retentionDays)
            Try
                ' Only *.bak files directly in the folder are considered, not those in subfolders.
                For Each file In New IO.DirectoryInfo(folder).GetFiles("*.bak")
                    ' For example, with RetentionDays 14, a file last written 15 days ago is
                    ' deleted and one written 13 days ago is kept. Both sides of the comparison
                    ' use local time.
                    If file.LastWriteTime < Date.Now.AddDays(-retentionDays) Then
                        addInfo?.Invoke($"Deleting {file.Name}", False, False)
                        file.Delete()
                    End If
                Next
            Catch ex As Exception
                ' An exception stops the loop, and files deleted before it stay deleted.
                Return New JobHelperResult(ex, $"An error occurred while deleting old backups")
            End Try
            Return New JobHelperResult()
        End Function

#End Region

#Region "Azure"

        ''' <summary>
        ''' The database's current service objective (e.g. "S2"), returned as Information.
        ''' </summary>
        Public Function GetCurrentAzureLevel() As JobHelperResult
            ' DATABASEPROPERTYEX with 'ServiceObjective' is read as a single value through the
            ' scalar path of Execute.
            Return Execute(_appDbService.DBConnection.AppDbCredentials, "SELECT CONVERT(varchar(50), DATABASEPROPERTYEX(DB_NAME(), 'ServiceObjective'))", 60, Nothing, True)
        End Function

        ''' <summary>
        ''' Changes the service objective and, when asked, records the elevation time in Config.
        ''' </summary>
        Public Function SetAzureLevel(levelName As String, addInfo As Action(Of String, Boolean, Boolean), Optional isElevate As Boolean = False, Optional isRecordElevation As Boolean = False) As JobHelperResult
            ' ALTER DATABASE cannot take the level as a parameter, so only letters, digits and
            ' underscores are let into the SQL literal. For example, "S2" and "GP_Gen5_2" pass,
            ' but "S2'" is rejected.
            If String.IsNullOrEmpty(levelName) OrElse Not levelName.All(Function(c) Char.IsLetterOrDigit(c) OrElse c = "_"c) Then
                Return New JobHelperResult($"'{levelName}' is not a valid Azure service level")
            End If
            Dim credentials = _appDbService.DBConnection.AppDbCredentials
            addInfo?.Invoke($"Setting the Azure service level of {credentials.Database} to {levelName} ...", True, False)
            ' Scaling can take minutes, hence the timeout of 600 seconds.
            Dim result = Execute(credentials, $"ALTER DATABASE {QuoteName(credentials.Database)} MODIFY (SERVICE_OBJECTIVE = '{levelName}')", 600)
            ' The elevation time is recorded only when the level change succeeded and recording
            ' was requested.
            If result.IsCriticalError OrElse Not isRecordElevation Then Return result
            Return New JobHelperResult(_appDbService.Config_AzureLevelElevatedDateTime.Execute(isElevate), "An error occurred while recording the elevation time")
        End Function

#End Region

        ''' <summary>
        ''' The value of one "@Name = value" job parameter (Nothing when absent).
        ''' </summary>
        Private Function Parameter(name As String) As String
            ' A missing schedule row or a NULL PARAMETERTEXT both give Nothing.
            Dim text As String = _dbScheduleJobDataRow?.Field(Of String)(DBScheduleJob.Fields.PARAMETERTEXT)
            If text Is Nothing Then Return Nothing
            ' The name must be followed by exactly " = ". This also keeps "@Backup" from matching
            ' "@BackupFolder = ...".
            Dim search As String = $"@{name} = "
            Dim index As Integer = text.IndexOf(search, StringComparison.OrdinalIgnoreCase)
            If index < 0 Then Return Nothing
            ' For example, given "@BackupFolder = D:\Bak @RetentionDays = 14",
            ' Parameter("RetentionDays") takes "14". The match on the name ignores case.
            Dim value As String = text.Substring(index + search.Length)
            ' A value ends at the next "@", so any value containing "@" is cut short at that
            ' point.
            Dim nextIndex As Integer = value.IndexOf("@"c)
            Return If(nextIndex < 0, value, value.Substring(0, nextIndex)).Trim
        End Function

        Private Shared Function QuoteName(name As String) As String
            ' Closing brackets are doubled so that the name stays one identifier. For example,
            ' my]db becomes [my]]db].
            Return $"[{name.Replace("]", "]]")}]"
        End Function

        ''' <summary>
        ''' Each call opens and disposes its own connection, and every failure is reported through
        ''' the returned JobHelperResult rather than thrown.
        ''' </summary>
        Private Shared Function Execute(credentials As AppDBCredentials, sql As String, timeout As Integer, Optional parameter As SqlParameter = Nothing, Optional isScalar As Boolean = False) As JobHelperResult
            Dim conn As New Connection
            Try
                If Not conn.OpenConn(credentials.Server, credentials.Database, credentials.UserName, credentials.Password) Then
                    ' A failed open returns the connection error text as the critical error
                    ' message.
                    Return New JobHelperResult(conn.ConnectionError)
                End If
                Dim cmd As New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.Text, .CommandText = sql, .CommandTimeout = timeout}
                If parameter IsNot Nothing Then cmd.Parameters.Add(parameter)
                If isScalar Then
                    Dim tbl As New DataTable
                    Using adapter As New SqlDataAdapter With {.SelectCommand = cmd}
                        adapter.Fill(tbl)
                    End Using
                    ' For a scalar query, the first cell of the first row, converted to text,
                    ' becomes the Information.
                    Return New JobHelperResult(criticalErrorMessage:=Nothing, information:=tbl.SafeRows(0)?.Item(0)?.ToString)
                End If
                cmd.ExecuteNonQuery()
                Return New JobHelperResult()
            Catch ex As Exception
                ' The error message includes the full SQL text, which makes it easier to see which
                ' statement failed.
                Return New JobHelperResult(ex, $"An error occurred while executing '{sql}'")
            Finally
                ' Finally disposes the connection even when a Return inside Try has already set
                ' the result.
                conn.Dispose()
            End Try
        End Function

    End Class
End Namespace
