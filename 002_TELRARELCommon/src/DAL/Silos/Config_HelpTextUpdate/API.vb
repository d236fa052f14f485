' Runs the usp_ProcessConfig_HelpTextUpdate stored procedure and reports the outcome as a
' ProcResult. Execute sends one bit parameter over a connection opened from the credentials given
' at construction. While the command runs, Proc_InfoMessage collects server messages into a
' StringBuilder. Success or failure is recorded through ProcResult.Finalise, and process-related
' cache is expired afterwards whether or not the call succeeded. A cache item list is kept and can
' be queried by ID.
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Text
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Config_HelpTextUpdate


    Public Class API

#Region " Private Members "
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced at the start of each Execute call and attached to the result in the Finally
        ''' block.
        ''' </summary>
        Private _infoMessage As StringBuilder
#End Region

#Region " Public Properties "
#Region " Cache "
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Config_HelpTextUpdate"
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item has this ID, so both a missing ID and a
                ' duplicated ID give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
#End Region
#End Region

#Region " Construction & Destruction "
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region " Public Methods "

#Region " ** WRITE Methods ** "
        Public Function Execute(Optional IsHelpTextUpdate As Boolean = False) As ProcResult
            Dim paramList As New List(Of SqlParameter)
            Dim procResult As ProcResult
            Dim whereClause As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                paramList.Add(ParameterHelper.CreateParameter("IsHelpTextUpdate", SqlDbType.Bit, ParameterDirection.Input, IsHelpTextUpdate))

                procResult = New ProcResult() With {.ProcName = "usp_ProcessConfig_HelpTextUpdate",
                                                    .RootName = "Config_HelpTextUpdate",
                                                    .Parameters = paramList,
                                                    .ProcType = Enums.ProcType.PROCESS}

                ' The hourglass shown here is hidden in the outer Finally, even when an exception
                ' escapes the inner block.
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Framework.Connection
                Dim cmd As New SqlCommand
                _infoMessage = New StringBuilder
                Dim startTicks As Long = DateTime.Now.Ticks
                Try
                    ' A failed open is thrown so that the catch blocks below record the connection
                    ' error through Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(PURECACHEQUERYTIMEOUTS.Config_HelpTextUpdate)
                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(paramList.ToArray)

                    ' Attached before execution so that messages raised while the procedure runs
                    ' are captured, and detached again in Finally.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()

                    ' Only non-web runs save the expiry record for this cache entry.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(PURECACHEQUERYTIMEOUTS.Config_HelpTextUpdate)

                    procResult.Finalise(whereClause, startTicks, Nothing)
                    Return procResult

                Catch sex As SqlException
                    ' SQL errors go into their own argument slot, separate from general
                    ' exceptions.
                    procResult.Finalise(whereClause, startTicks, Nothing, Nothing, sex)
                Catch ex As Exception
                    procResult.Finalise(whereClause, startTicks, Nothing, ex)
                Finally
                    procResult.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try
                ' Reached only after an exception was caught, because the success path returns
                ' earlier.
                Return procResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region

#End Region

#Region " Private Procedure Methods "
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
#End Region

    End Class

End Namespace
