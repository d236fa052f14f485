' Runs the usp_ProcessTaxReturn_Cancel stored procedure to cancel a tax return, or to undo a
' cancel, and returns the outcome as a ProcResult. Execute first records the inputs in a
' ChangeLogHelper and reads the tax return as it stood before the change. It then opens its own
' connection and runs the procedure, collecting SQL PRINT output through Proc_InfoMessage into the
' shared _infoMessage buffer. Afterwards it expires process-related cache and, on success, writes
' a change-log entry. Errors inside the run are folded into the returned result rather than
' thrown.
#Region " Imports "
Imports System.Text
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
#End Region

Namespace DAL.Silos.TaxReturn_Cancel

    Public Class API
        ''' <summary>
        ''' Connection details used by every Execute call to open a fresh connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced with an empty buffer on each Execute run and filled only by Proc_InfoMessage
        ''' while the handler is attached.
        ''' </summary>
        Private _infoMessage As StringBuilder

#Region " Properties "

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_Cancel"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this id, so no match and duplicate
                ' matches both give False.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property


#End Region

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Execute
        ''' </summary>
        ''' <param name="TaxReturnID"></param>
        ''' <param name="Undo"></param>
        Public Function Execute(Optional TaxReturnID As Integer? = Nothing, Optional ByVal Undo As Boolean = False, Optional ByVal ClientID As Integer? = Nothing) As ProcResult
            Dim inputParameters As New List(Of SqlParameter)
            Dim seed As String = Nothing
            ' Read once at the start, so the change-log decision in the Finally block uses the
            ' setting as it was when the call began.
            Dim hasChangeLog = RENNONOR.HasChangeLog
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                inputParameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                inputParameters.Add(ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

                Dim dbResult As New ProcResult() With {
                .ProcName = "usp_ProcessTaxReturn_Cancel",
                .RootName = "TaxReturn_Cancel",
                .Parameters = inputParameters,
                .ProcType = Constants.Enums.ProcType.PROCESS
                }

                ' The outer Finally hides the hourglass on every path, including exceptions thrown
                ' before the connection is opened.
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim changeLogHelper As New ChangeLogHelper(False, False, True)

                ' Read before the procedure runs, so the change log gets the name as it stood
                ' before the cancel or undo; Nothing when it found no row.
                Dim selectResult As CacheItem = RENNONOR.DataLayer.TaxReturn.Get(TaxReturnID)

                'Get affected wc items for change log
                Dim WC_ID? As Integer = Nothing
                Dim Assignment As String = Nothing

                changeLogHelper.Compare("TaxReturnID", TaxReturnID, Nothing, Nothing, Nothing, False)

                changeLogHelper.Compare("Undo", Undo, False, Nothing, Nothing, False)

                Dim dbc As New Connection
                Dim cmd As New SqlCommand
                ' Holds the start time in ticks, not a duration; Finalise receives this starting
                ' point.
                Dim timeTaken As Long = DateTime.Now.Ticks


                _infoMessage = New StringBuilder
                Try
                    ' Turning a failed open into an exception sends it to the general Catch, so
                    ' the connection error ends up in the result instead of escaping to the
                    ' caller.
                    If Not dbc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbc.ConnectionError)

                    cmd.Connection = dbc.Conn
                    cmd.CommandType = Data.CommandType.StoredProcedure
                    ' The timeout is looked up for this specific procedure rather than taken from
                    ' a fixed default.
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessTaxReturn_Cancel)

                    cmd.CommandText = dbResult.ProcName
                    cmd.Parameters.AddRange(inputParameters.ToArray)

                    'Send informational messages from SQL (PRINT ...) to the proc result for use in unit tests
                    ' The handler is attached before ExecuteNonQuery so messages printed during
                    ' the run are collected into the fresh buffer.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()


                    ' Only runs after ExecuteNonQuery returns without error, and only outside the
                    ' web context.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_ProcessTaxReturn_Cancel)

                    dbResult.Finalise(seed, timeTaken, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    ' SQL errors and other exceptions go into different Finalise arguments, so the
                    ' result can tell them apart.
                    dbResult.Finalise(seed, timeTaken, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception
                    dbResult.Finalise(seed, timeTaken, Nothing, ex, Nothing, False)

                Finally
                    ' Set on success and on failure alike, so PRINT output is available even when
                    ' the procedure raised an error.
                    dbResult.Information = _infoMessage
                    ' Detaching the handler stops the connection from holding a reference back to
                    ' this instance.
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Process-related cache is expired whether or not the procedure succeeded.
                    CacheExpiry.ExpireProcessRelatedCache()
                    ' The entry is saved only when change logging was on at the start and the
                    ' procedure succeeded. The name comes from the first row of the pre-run read.
                    If hasChangeLog AndAlso dbResult.Success Then RENNONOR.DataLayer.ChangeLog.Save(Nothing,
                                                                                                4,
                                                                                                changeLogHelper.ChangeText,
                                                                                                TaxReturnID,
                                                                                                selectResult.Data.SafeRows(0)?.Field(Of String)(TaxReturn.Fields.TAXRETURNFULLNAME),
                                                                                                WC_ID,
                                                                                                Assignment,
                                                                                                Constants.Enums.DBChangeLogKey.TaxReturn_Cancel,
                                                                                                Nothing,
                                                                                                Nothing,
                                                                                                Nothing)
                    If dbc IsNot Nothing Then dbc.CloseConn()
                    dbc.Dispose()
                End Try
                ' Callers check dbResult.Success rather than catching exceptions, because the
                ' inner Catch blocks absorb failures.
                Return dbResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Save messages from SQL PRINT statements to ProcResult.Information for use in unit tests
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            ' Each PRINT message becomes its own line in the buffer.
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
