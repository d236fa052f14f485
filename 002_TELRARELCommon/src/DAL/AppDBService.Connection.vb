' Opens and closes the application's SQL Server connection and runs ad hoc SQL through it,
' wrapping each outcome in a ProcResult or CacheItem that records timing and any error. OpenConn
' connects, detects Azure from the server edition, and then, except for the master database, loads
' the per-procedure settings table once and the global live flags once per instance.
' GetQueryTimeout, GetCacheExpiryMins and GetMaxRows look up rows in that settings table by
' procedure ID, with fallbacks. ExecuteSqlCommand and ExecuteSqlScript share the InfoMessage
' buffer through Proc_InfoMessage, clearing it at the start of each call and attaching it to the
' result.
Imports TELRAREL.Common.DAL.Framework
Namespace DAL

    Partial Public Class AppDBService

#If False Then ' repeat: DBConnection is declared in AppDBService.Construction.vb, the flags in AppDBService.EnvironmentFlags.vb
        Public Property DBConnection As Framework.Connection
        Public Property IsAzure As Boolean

        Public Property IsLiveDatabase As Boolean
        Public Property IsLiveServer As Boolean
#End If

        ' open database connection
        Public Function OpenConn(dbServer As String, dbName As String, dbUser As String, dbUserPassword As String) As Boolean

            ' A failed open returns False before any query runs, so IsAzure and the live flags
            ' keep whatever values they already had.
            If Not DBConnection.OpenConn(dbServer, dbName, dbUser, dbUserPassword) Then
                Return False
            End If

            Dim dataItem As CacheItem
            Dim serverEdition As String

            ' SERVERPROPERTY returns sql_variant, so it is converted to VARCHAR to let the row be
            ' read with Field(Of String) below.
            dataItem = ExecuteSqlSelect("SELECT CONVERT(VARCHAR(MAX), SERVERPROPERTY('edition')) AS ServerEdition")
            ' Every failure path in this method copies a message into DBConnection.ConnectionError
            ' and returns False, so callers read the reason from there.
            If Not dataItem.Success Then
                DBConnection.ConnectionError = dataItem.UserErrorMessage(Nothing)
                Return False
            End If
            If dataItem.IsEmpty Then
                DBConnection.ConnectionError = dataItem.EmptyDataErrorMessage
                Return False
            End If

            ' The edition is trimmed and then compared exactly, so IsAzure is True only for the
            ' text "SQL Azure".
            serverEdition = dataItem.Data.Rows(0).Field(Of String)("ServerEdition").Trim
            IsAzure = (serverEdition = "SQL Azure")

            ' Connecting to master stops after the edition check, without loading the procedure
            ' settings or the live flags.
            If dbName = "master" Then
                Return True
            End If

            ' The settings table is fetched only while it is still Nothing, so later reconnects
            ' reuse it. An empty result counts as a failure and leaves it Nothing, so the next
            ' OpenConn tries again.
            If _dbProcDataData Is Nothing Then
                dataItem = DBProcData.Get(Nothing)
                If Not dataItem.Success Then
                    DBConnection.ConnectionError = dataItem.UserErrorMessage(Nothing)
                    Return False
                End If
                If dataItem.IsEmpty Then
                    DBConnection.ConnectionError = dataItem.EmptyDataErrorMessage
                    Return False
                Else
                    _dbProcDataData = dataItem.Data
                End If
            End If

            ' _isInitialised is set only after both live flags are read. A failed config read
            ' therefore leaves it False, and the next OpenConn repeats the read.
            If _isInitialised Then
                Return True
            End If

            '-- global config
            dataItem = Config.Get(Nothing)
            If Not dataItem.Success Then
                DBConnection.ConnectionError = dataItem.UserErrorMessage(Nothing)
                Return False
            End If
            ' Config must return exactly one row. Zero rows or several rows both fail the
            ' connection.
            If Not dataItem.IsSingleRow Then
                DBConnection.ConnectionError = dataItem.SingleRowDataErrorMessage
                Return False
            End If
            ' Field(Of Boolean) throws on a DBNull value, and nothing here catches it, so both
            ' columns must hold a value.
            IsLiveDatabase = dataItem.Data.Rows(0).Field(Of Boolean)(Silos.Config.Fields.IsLiveDatabase)
            IsLiveServer = dataItem.Data.Rows(0).Field(Of Boolean)(Silos.Config.Fields.IsLiveServer)

            _isInitialised = True

            '-- return to caller
            Return True

        End Function

        ' close database connection
        Public Sub CloseConn()

            ' Closing is passed straight to the framework connection. The cached settings and
            ' flags stay in place for the next OpenConn.
            DBConnection.CloseConn()

        End Sub

        ' supplementary parameters
        ' Private _dbProcDataData As DataTable ' repeat: declared in AppDBService.vb

        ' internals
        ' Private _isInitialised As Boolean ' repeat: declared in AppDBService.vb

        Friend Function GetQueryTimeout(ProcID As Integer) As Integer

            ' The fallback applies when no settings row matches the ID or its QueryTimeout is
            ' null.
            Const DEFAULTQUERYTIMEOUT = 30

            ' This ID gets the default without reading _dbProcDataData, which stays Nothing until
            ' OpenConn has loaded it.
            If ProcID = Constants.Enums.DBProcData.usp_System_GetDBProcData Then
                Return DEFAULTQUERYTIMEOUT
            End If

            ' The first row matching ProcID, or Nothing. For example, no row gives 30, a row with
            ' a null QueryTimeout gives 30, and a row holding 120 gives 120.
            Dim wrkrow = Helpers.GeneralHelpers.SafeRows(Helpers.GeneralHelpers.Filter(_dbProcDataData, Silos.DBProcData.Fields.ProcID, ProcID), 0)

            Return (wrkrow?.Field(Of Integer?)(Silos.DBProcData.Fields.QueryTimeout)) _
                           .GetValueOrDefault(DEFAULTQUERYTIMEOUT)

        End Function

        Friend Function GetCacheExpiryMins(ProcID As Integer) As Integer

            ' The same lookup pattern as GetQueryTimeout, with 900 minutes as the fallback for a
            ' missing row or a null CacheExpiryMins.
            Const DEFAULTEXPIRYMINS = 900

            If ProcID = Constants.Enums.DBProcData.usp_System_GetDBProcData Then
                Return DEFAULTEXPIRYMINS
            End If

            Dim wrkrow = Helpers.GeneralHelpers.SafeRows(Helpers.GeneralHelpers.Filter(_dbProcDataData, Silos.DBProcData.Fields.ProcID, ProcID), 0)

            Return (wrkrow?.Field(Of Integer?)(Silos.DBProcData.Fields.CacheExpiryMins)) _
                           .GetValueOrDefault(DEFAULTEXPIRYMINS)

        End Function

        ''' <summary>
        ''' Unlike the other two lookups, this has no fallback. A missing row, a null MaxRows, or
        ''' the settings procedure itself all give Nothing.
        ''' </summary>
        Friend Function GetMaxRows(ProcID As Integer) As Integer?

            If ProcID = Constants.Enums.DBProcData.usp_System_GetDBProcData Then
                Return Nothing
            End If

            Dim wrkrow = Helpers.GeneralHelpers.SafeRows(Helpers.GeneralHelpers.Filter(_dbProcDataData, Silos.DBProcData.Fields.ProcID, ProcID), 0)

            Return wrkrow?.Field(Of Integer?)(Silos.DBProcData.Fields.MaxRows)

        End Function

        ' general errors
        ' Public Property InfoMessage As Text.StringBuilder ' repeat: InfoMessage is declared in AppDBService.Construction.vb

        Private Sub _
            Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)

            ' SQL Server sends this exact caution after sp_rename. It is dropped so it does not
            ' appear in the collected messages, and any other wording still gets through.
            If e.Message = "Caution: Changing any part of an object name could break scripts and stored procedures." Then
                Exit Sub
            End If

            ' Messages from every handled command build up here until the next wrapper call clears
            ' the buffer.
            InfoMessage.AppendLine(e.Message)

        End Sub

        ' query wrapper - no return data
        Public Function ExecuteSqlCommand(sql As String, Optional timeout As Integer? = Nothing, Optional isHideParameterText As Boolean = False) As ProcResult

            ' The start tick count is passed to Finalise so the result can record how long the
            ' call took.
            Dim starttime As Long = DateTime.Now.Ticks
            Dim sqlCmd As Microsoft.Data.SqlClient.SqlCommand = DBConnection.Conn.CreateCommand

            '-- set command parameters
            sqlCmd.CommandText = sql

            Dim result As New Framework.ProcResult With {.CommandText = sql, .IsHideParameterText = isHideParameterText}

            ' The buffer is shared by the whole instance, so it is cleared so that this result
            ' carries only this call's messages.
            InfoMessage.Clear()

            ' The handler is attached for this call only and removed in Finally, so repeated calls
            ' do not stack handlers and duplicate each message.
            AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

            '-- specify control timeout parameters
            If timeout.HasValue Then
                ' With no timeout given, the SqlCommand default of 30 seconds applies.
                sqlCmd.CommandTimeout = timeout.Value
            End If

            '-- execute query
            Try
                ' The connection is opened if needed, and Finally always closes it, so the shared
                ' connection is closed after this call even if it was open before.
                If sqlCmd.Connection.State <> ConnectionState.Open Then sqlCmd.Connection.Open()
                sqlCmd.ExecuteNonQuery()
                ' Finalise takes a general exception in its fourth argument and a SqlException in
                ' its fifth. The catches below rely on that order.
                result.Finalise(Nothing, starttime, Nothing, Nothing, Nothing, False)
            Catch ex As Microsoft.Data.SqlClient.SqlException
                result.Finalise(Nothing, starttime, Nothing, Nothing, ex, False)
            Catch generalex As Exception
                result.Finalise(Nothing, starttime, Nothing, generalex, Nothing, False)
            Finally
                result.Information = InfoMessage
                If Not sqlCmd.Connection Is Nothing Then
                    RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    sqlCmd.Connection.Close()
                End If
                sqlCmd.Connection = Nothing
                sqlCmd = Nothing
            End Try

            '-- return to caller
            Return result

        End Function

        Public Function ExecuteSqlScript(sql As String, Optional timeout As Integer? = Nothing) As ProcResult

            Dim starttime As Long = DateTime.Now.Ticks
            Dim sqlCmd As Microsoft.Data.SqlClient.SqlCommand = DBConnection.Conn.CreateCommand
            ' BeginTransaction runs outside the Try and needs an open connection, because this
            ' method does not open it the way ExecuteSqlCommand does.
            Dim sqlTran As Microsoft.Data.SqlClient.SqlTransaction = DBConnection.Conn.BeginTransaction
            Dim result As New Framework.ProcResult With {.CommandText = sql}

            InfoMessage.Clear()

            AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

            '-- specify control timeout parameters
            If timeout.HasValue Then
                sqlCmd.CommandTimeout = timeout.Value
            End If

            '-- execute query
            Try

                ' A trailing CRLF is appended so that a final GO with no line ending after it
                ' still matches the splitter.
                sql = sql & vbCrLf
                ' Splits on every uppercase "GO" at the start of a line (after any spaces or tabs)
                ' and immediately followed by CRLF, case-sensitive. Scripts with bare LF line endings
                ' stay one batch.
                Dim Batches() As String = System.Text.RegularExpressions.Regex.Split(sql, "(?m)^[ \t]*GO" & vbCrLf)

                ' Splitting can produce empty pieces, for example when the script starts with GO
                ' or two GO lines are adjacent. The check below skips them.
                For Each sqlbatch In Batches

                    If sqlbatch <> "" Then
                        ' SqlClient requires every command on a connection with a pending local
                        ' transaction to be enlisted in it.
                        sqlCmd.Transaction = sqlTran
                        sqlCmd.CommandText = sqlbatch
                        sqlCmd.ExecuteNonQuery()
                    End If

                Next

                ' The commit happens only after every batch succeeds, so a failure in any batch
                ' undoes all the earlier ones.
                sqlTran.Commit()
                result.Finalise(Nothing, starttime, Nothing, Nothing, Nothing, False)

            Catch ex As Microsoft.Data.SqlClient.SqlException

                Try
                    ' A Nothing Connection means the transaction is already finished, for example
                    ' after the server rolled it back, and Rollback would throw.
                    If Not sqlTran.Connection Is Nothing Then
                        sqlTran.Rollback()
                    End If
                    result.Finalise(Nothing, starttime, Nothing, Nothing, ex, False)
                Catch rollbackex As Microsoft.Data.SqlClient.SqlException
                    result.Finalise(Nothing, starttime, Nothing, Nothing, rollbackex, False)
                End Try

            Catch generalex As Exception

                Try
                    If Not sqlTran.Connection Is Nothing Then
                        sqlTran.Rollback()
                    End If
                    result.Finalise(Nothing, starttime, Nothing, generalex, Nothing, False)
                Catch rollbackex As Microsoft.Data.SqlClient.SqlException
                    result.Finalise(Nothing, starttime, Nothing, Nothing, rollbackex, False)
                End Try

            Finally
                result.Information = InfoMessage
                If Not sqlCmd.Connection Is Nothing Then
                    RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' The connection is closed whether the script committed or rolled back.
                    sqlCmd.Connection.Close()
                End If
            End Try

            '-- return to caller
            Return result

        End Function

        ' query wrapper - return data
        Public Function ExecuteSqlSelect(sql As String, Optional timeout As Integer? = Nothing) As CacheItem

            Dim starttime As Long = DateTime.Now.Ticks
            Dim sqlDA As New Microsoft.Data.SqlClient.SqlDataAdapter
            Dim dtData As New DataTable
            ' No InfoMessage handler is attached here. Fill opens a closed connection and closes
            ' it again, but leaves an already open one open.
            Dim sqlCmd As Microsoft.Data.SqlClient.SqlCommand = DBConnection.Conn.CreateCommand
            Dim dataItem As New CacheItem With {.SelectCommand = sql}

            '-- specify control timeout parameters
            If timeout.HasValue Then
                sqlCmd.CommandTimeout = timeout.Value
            End If

            '-- set command parameters
            Try
                sqlCmd.CommandText = sql
                '-- load data
                sqlDA.SelectCommand = sqlCmd
                ' BeginLoadData suspends notifications and constraint checks while Fill loads the
                ' rows, and EndLoadData turns them back on.
                dtData.BeginLoadData()
                sqlDA.Fill(dtData)
                dtData.EndLoadData()

                dataItem.MasterData = dtData
                ' The cache item ID is the tick count at the moment the load finished.
                dataItem.CacheItemID = DateTime.Now.Ticks

                dataItem.Finalise(Nothing, starttime, Nothing, Nothing, Nothing, False)

            Catch ex As Microsoft.Data.SqlClient.SqlException

                dataItem.Finalise(Nothing, starttime, Nothing, Nothing, ex, False)

            Catch generalex As Exception

                dataItem.Finalise(Nothing, starttime, Nothing, generalex, Nothing, False)

            Finally
                sqlDA.Dispose()
                dtData.Dispose()
            End Try

            '-- return to caller
            Return dataItem

        End Function

    End Class

End Namespace
