' Runs the stored procedure usp_ProcessQuestionScreen_SortOrder with no parameters and reports the
' outcome as a ProcResult. Execute opens a connection from the credentials given to the
' constructor and gathers any server info messages into a buffer that becomes the result's
' Information. Errors are recorded on the result rather than thrown. Whatever the outcome,
' CacheExpiry then clears the cached lists of eight related data-layer silos, and the busy
' indicator shown at the start is hidden on return.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.QuestionScreen_SortOrder

    Public Class API

#Region "Private Fields"

        Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials
        ''' <summary>
        ''' Buffer for server InfoMessage text. It is replaced at the start of each Execute so one
        ''' run's messages do not carry into the next, and it is handed to the result in the Finally
        ''' block.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

#End Region

#Region "Internal Properties"

        Friend Property CacheItemList As Concurrent.BlockingCollection(Of TELRAREL.Common.DAL.Framework.CacheItem) = New Concurrent.BlockingCollection(Of TELRAREL.Common.DAL.Framework.CacheItem)
        Friend Property CacheName As String = "QuestionScreen_SortOrder"

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' True only when exactly one cached item has this id; no match and a duplicate id both
        ''' give False.
        ''' </summary>
        Default Public Readonly Property CacheExists(id As Int64) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Failures while opening the connection or running the procedure are caught and passed to
        ''' Finalise, so callers inspect the returned ProcResult instead of catching exceptions.
        ''' </summary>
        Public Function Execute() As TELRAREL.Common.DAL.Framework.ProcResult

            ' Left empty, because the procedure is called without parameters.
            Dim procParams As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            Dim procName As String = Nothing
            Dim procResult As TELRAREL.Common.DAL.Framework.ProcResult = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                procResult = New TELRAREL.Common.DAL.Framework.ProcResult With {.ProcName = "usp_ProcessQuestionScreen_SortOrder",
                                                                             .RootName = "QuestionScreen_SortOrder",
                                                                             .Parameters = procParams,
                                                                             .ProcType = [TELRAREL].Common.DAL.Constants.Enums.ProcType.PROCESS}

                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Build SqlConnection and SqlCommand objects
                Dim conn As New TELRAREL.Common.DAL.Framework.Connection
                Dim cmd As New Microsoft.Data.SqlClient.SqlCommand
                Dim procStart As Long = DateTime.Now.Ticks
                _infoMessage = New Text.StringBuilder
                Try

                    ' Open database connection and configure SqlCommand
                    If conn.OpenConn(_appDbCredentials.Server,
                                  _appDbCredentials.Database,
                                  _appDbCredentials.UserName,
                                  _appDbCredentials.Password) = False Then
                        ' A failed open lands in the general Exception catch below; cmd.Connection
                        ' has not been assigned yet at this point.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessQuestionScreen_SortOrder)
                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(procParams.ToArray)

                    ' Set up event handler for processing InfoMessage events
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    ' Only when IsWeb is False is this procedure recorded through
                    ' DBWebCacheExpiry.Save.
                    If RENNONOR.IsWeb = False Then
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_ProcessQuestionScreen_SortOrder)
                    End If

                    procResult.Finalise(procName, procStart, Nothing, Nothing, Nothing, False)

                Catch sqlEx As Microsoft.Data.SqlClient.SqlException

                    procResult.Finalise(procName, procStart, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception

                    procResult.Finalise(procName, procStart, Nothing, ex, Nothing, False)

                Finally

                    ' Set even on failure, so messages sent before an error still reach the
                    ' caller.
                    procResult.Information = _infoMessage

                    ' Guarded because a failed open throws before cmd.Connection is assigned,
                    ' leaving no handler to detach.
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs in Finally, so the related caches are cleared even when the procedure
                    ' failed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If Not conn Is Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()

                End Try

                Return procResult

            Finally

                ' Runs on every exit from Execute, after the connection has been closed.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Attached only around ExecuteNonQuery; each message is appended on its own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class

    Public Class CacheExpiry

        ''' <summary>
        ''' Empties the cached item lists of eight related silos so their next reads go to the
        ''' database; this silo's own list is not among them.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            RENNONOR.DataLayer.QuestionScreen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturnTypeCaption_All.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturnTypeCaption_List.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
