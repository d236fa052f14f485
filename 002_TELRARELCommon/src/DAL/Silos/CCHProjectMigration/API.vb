Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports System.Text
Imports TELRAREL.Common.DAL.Constants

Namespace DAL.Silos.CCHProjectMigration
''' <summary>
''' Runs the CCHProjectMigration procedure.
''' </summary>
Public Class API

    ''' <summary>
    ''' Connection details read on every Execute; each run opens its own connection with these
    ''' values.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Execute never adds to this list. CacheExpiry.ExpireProcessRelatedCache clears the list held
    ''' by RENNONOR.DataLayer.CCHProjectMigration.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "CCHProjectMigration"

    ''' <summary>
    ''' True only when exactly one cached item has this ID. IDs are the tick counts taken when each
    ''' item was loaded.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' Runs usp_ProcessCCHProjectMigration with no parameters. Failures inside the inner Try are
    ''' caught and recorded through Finalise, so callers inspect the returned ProcResult instead of
    ''' catching. Only the outer Finally guards the ProcResult construction.
    ''' </summary>
    Public Function Execute() As ProcResult
        Dim paramList As New List(Of SqlParameter)
        Dim procResult As ProcResult

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            procResult = New ProcResult() With {.ProcName = "usp_ProcessCCHProjectMigration",
                                                .RootName = "CCHProjectMigration",
                                                .Parameters = paramList,
                                                .ProcType = Enums.ProcType.PROCESS}

            ' Shown before connecting and hidden in the outer Finally, so the hourglass is cleared
            ' even when cleanup in the inner Finally throws.
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As New SqlCommand
            Dim startTicks As Long = Date.Now.Ticks
            ' Server messages raised while the procedure runs are handed back in Information.
            _infoMessage = New StringBuilder
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessCCHProjectMigration)
                cmd.CommandText = procResult.ProcName
                cmd.Parameters.AddRange(paramList.ToArray)

                ' Attached only after cmd.Connection is set, because the handler hangs off the
                ' connection. Messages the procedure prints land in _infoMessage until the Finally
                ' block detaches it.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()

                ' If the procedure throws, this save is skipped. It also never runs under the web
                ' host.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_ProcessCCHProjectMigration)

                procResult.Finalise(Nothing, startTicks, Nothing)
            Catch sex As SqlException
                ' Caught before the general Exception so that SQL errors reach Finalise in their
                ' own argument slot.
                procResult.Finalise(Nothing, startTicks, Nothing, Nothing, sex)
            Catch ex As Exception
                procResult.Finalise(Nothing, startTicks, Nothing, ex)
            Finally
                ' Set in Finally so that messages collected before a failure are returned as well.
                procResult.Information = _infoMessage
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Related cache is expired whether the procedure succeeded or failed.
                CacheExpiry.ExpireProcessRelatedCache()
                ' The connection is closed only after related cache has been expired.
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            Return procResult
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' A single field shared by all Execute calls on this instance, replaced at the start of each
    ''' run.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
