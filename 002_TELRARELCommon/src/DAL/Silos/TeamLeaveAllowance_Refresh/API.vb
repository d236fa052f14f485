' Runs one parameterless stored procedure that refreshes team leave allowances, and reports the
' outcome as a ProcResult. Execute opens a connection with the stored credentials and hooks the
' connection's InfoMessage event so server messages collect in a StringBuilder. It then runs the
' procedure and finalises the result with any SQL or general exception that was caught. On every
' path it attaches the collected messages, unhooks the handler, clears the allowance cache and
' closes the connection. The hourglass callbacks bracket the whole call.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TeamLeaveAllowance_Refresh
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced at the start of each Execute call, so it holds only the messages from the
        ''' latest run.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TeamLeaveAllowance_Refresh"

        ''' <summary>
        ''' True only when exactly one cached item has this ID: no match, or two or more matches,
        ''' gives False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional ByVal OverrideQueryTimeout As Integer? = Nothing) As ProcResult
            Dim returnVal As ProcResult
            Dim SQLParameters As New List(Of SqlParameter)
            Dim ErrDetail As String = Nothing

            Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try
                returnVal = New ProcResult With {
                    .ProcName = "usp_ProcessTeamLeaveAllowance_Refresh",
                    .RootName = "TeamLeaveAllowance_Refresh",
                    .Parameters = SQLParameters,
                    .ProcType = Constants.Enums.ProcType.PROCESS
                }

                Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim Conn As New Connection
                Dim Proc As New SqlCommand
                ' A tick count taken just before the call, passed to Finalise for every outcome.
                Dim ProcessKey As Long = Date.Now.Ticks
                _infoMessage = New Text.StringBuilder
                Try
                    If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(Conn.ConnectionError)
                    Proc.Connection = Conn.Conn
                    Proc.CommandType = Data.CommandType.StoredProcedure
                    ' An override is used whenever it has a value, including 0, which SqlCommand
                    ' treats as no time limit; otherwise the timeout configured for this procedure
                    ' applies.
                    Proc.CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout.Value, Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessTeamLeaveAllowance_Refresh))
                    Proc.CommandText = returnVal.ProcName
                    Proc.Parameters.AddRange(SQLParameters.ToArray)

                    ' Attached before execution so messages raised while the procedure runs are
                    ' captured.
                    AddHandler Proc.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    Proc.ExecuteNonQuery()

                    returnVal.Finalise(ErrDetail, ProcessKey)

                Catch sqlEx As SqlException
                    returnVal.Finalise(ErrDetail, ProcessKey, sqlException:=sqlEx)
                Catch ex As Exception
                    returnVal.Finalise(ErrDetail, ProcessKey, caughtException:=ex)
                Finally
                    ' Set in Finally so server messages are still returned when the call fails.
                    returnVal.Information = _infoMessage
                    If Proc.Connection IsNot Nothing Then
                        RemoveHandler Proc.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' The allowance cache is cleared even on failure, so later reads go back to
                    ' the database.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If Conn IsNot Nothing Then Conn.CloseConn()
                    Conn.Dispose()
                End Try

            Finally
                Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

            Return returnVal
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            ' Each server message becomes its own line in the text returned as Information.
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class
End Namespace
