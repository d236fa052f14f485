' Runs the stored procedure that commits an imported tax return and reports the outcome as a
' ProcResult. Execute builds the parameters and opens a connection from the stored credentials. It
' collects the server's info messages through Proc_InfoMessage into a per-call buffer, then reads
' the returned tax return ID from the in-out parameter. Whatever happens, the buffer is copied to
' the result, process-related cache is expired, the connection is closed and the hourglass
' callback is hidden.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports System.Collections.Concurrent

Namespace DAL.Silos.TaxReturn_Commit

    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As Text.StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "TaxReturn_Commit"

#Region " Cache handling "

        ''' <summary>
        ''' True only when exactly one cached item has the ID; both zero matches and duplicate IDs
        ''' give False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#Region " TaxReturn "

        Public Function Execute(
            Optional TaxReturnImportLogID As Int32? = Nothing,
            Optional TaxReturnID As Int32? = Nothing
        ) As ProcResult

            Dim results As ProcResult
            Dim paramList As New List(Of SqlParameter)

            Dim msg As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                'Create the parameter set and Return Process ResultSets
                With paramList
                    .Add(Helpers.ParameterHelper.CreateParameter("TaxReturnImportLogID", Data.SqlDbType.Int, Data.ParameterDirection.Input, TaxReturnImportLogID))
                    ' InputOutput lets the procedure hand back a tax return ID, which is read
                    ' after execution by the name @TaxReturnID, so the parameter name must match
                    ' that lookup.
                    .Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", Data.SqlDbType.Int, Data.ParameterDirection.InputOutput, TaxReturnID))
                End With

                results = New ProcResult() With {
                    .ProcName = "usp_ProcessTaxReturn_Commit",
                    .RootName = "TaxReturn_Commit",
                    .Parameters = paramList,
                    .ProcType = DAL.Constants.Enums.ProcType.PROCESS
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                'Create the connection
                Dim connection As New Framework.Connection
                Dim cmd As New SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                ' Reset on every call, so Information carries only this call's messages.
                _infoMessage = New Text.StringBuilder
                Try
                    'Open a (shared) connection
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If

                    'With the Command object
                    With cmd
                        .Connection = connection.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessTaxReturn_Commit)
                        .CommandText = results.ProcName

                        'Add parameters (and attach output ones to variables)
                        .Parameters.AddRange(paramList.ToArray)

                        'Capture output
                        ' Attached before execution so messages raised by the procedure are
                        ' collected into _infoMessage. It is detached in Finally.
                        AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage

                        'Execute the procedure (we DON'T need read any output yet)
                        .ExecuteNonQuery()

                    End With

                    ' A null output comes back as DBNull, which DirectCast to Int32? cannot
                    ' convert, so it is mapped to Nothing first.
                    If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                        results.ReturnValue = Nothing
                    Else
                        results.ReturnValue = DirectCast(cmd.Parameters("@TaxReturnID").Value, Int32?)
                    End If

                    ' Only non-web processes record a web cache expiry for this procedure.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_ProcessTaxReturn_Commit)

                    results.Finalise(
                        msg,
                        startTicks,
                        Nothing,
                        Nothing,
                        Nothing,
                        False
                    )

                Catch ex As SqlException

                    ' SQL Server errors and other exceptions are passed to Finalise in different
                    ' argument positions, and neither is rethrown to the caller.
                    results.Finalise(msg, startTicks, Nothing, Nothing, ex, False)

                Catch ex As Exception

                    results.Finalise(msg, startTicks, Nothing, ex, Nothing, False)

                Finally
                    results.Information = _infoMessage

                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Runs on success and failure alike, so cached process data is dropped even
                    ' when the commit failed part way.
                    CacheExpiry.ExpireProcessRelatedCache()

                    'Finish up...
                    If connection IsNot Nothing Then
                        connection.CloseConn()
                    End If
                    connection.Dispose()
                End Try

            Finally
                ' The outer Finally hides the hourglass even when building the parameters or the
                ' result throws before any connection is made.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

            Return results

        End Function

        ''' <summary>
        ''' Appends each message the server sends over the connection while the handler is attached,
        ''' one per line.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class
End Namespace
