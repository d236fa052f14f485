Imports System.Collections.Concurrent
Imports System.Text
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.Overnight
''' <summary>
''' Runs the overnight processing procedure and returns its outcome as a ProcResult.
''' </summary>
Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "Overnight"
    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            ' True only when exactly one cached item has this id; a duplicated id gives False.
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' OverrideQueryTimeout replaces the configured timeout; when Nothing the configured value is
    ''' used.
    ''' </summary>
    Public Function Execute(Optional ByVal OverrideQueryTimeout As Integer? = Nothing) As ProcResult
        Dim result As Framework.ProcResult
        Dim params As New List(Of SqlParameter)
        Dim exMsg As String = Nothing

        TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
        Try
            result = New Framework.ProcResult With {.ProcName = "usp_System_ProcessOvernight", .RootName = "Overnight", .Parameters = params, .ProcType = DAL.Constants.Enums.ProcType.PROCESS}

            ' Fire the hourglass...
            TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' Create new DB connection
            Dim clsADO As New DAL.Framework.Connection
            Dim cmd As New SqlCommand
            ' Taken before the connection opens, so the recorded duration includes connecting.
            Dim startTicks As Long = Date.Now.Ticks

            ' Create a new StringBuilder to capture the info from the Proc_InfoMessage event
            _infoMessage = New StringBuilder
            Try
                ' Open the connection
                If Not clsADO.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(clsADO.ConnectionError)
                End If

                ' Set the Connection to the Command object you
                ' want to execute.
                cmd.Connection = clsADO.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = If(OverrideQueryTimeout Is Nothing, TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessOvernight), OverrideQueryTimeout.Value)

                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(params.ToArray)

                ' Listen for SQL PRINT / DEBUG statements. Trigger 'Proc_InfoMessage' with each PRINT / DEBUG statement
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' The InfoMessage handler is attached before this call so messages raised during
                ' execution are collected.
                cmd.ExecuteNonQuery()

                ' Immediately reset the persistent table cache tmestamp table, so the 1 minute timer isn't knocked out of sync
                If Not TELRAREL.Common.Helpers.RENNONOR.IsWeb Then
                    TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_System_ProcessOvernight)
                End If

                ' Success!
                result.Finalise(exMsg, startTicks)

            Catch sqlEx As SqlException
                ' SqlException is passed in its own argument so it is recorded apart from other
                ' exceptions.
                result.Finalise(exMsg, startTicks, , , sqlEx)
            Catch ex As Exception
                result.Finalise(exMsg, startTicks, , ex)
            Finally
                ' Add InfoMessage
                result.Information = _infoMessage

                ' Remove the InfoMessage event handler
                If Not cmd.Connection Is Nothing Then
                    ' Detached so the connection no longer calls back into this instance.
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                ' Clear related Cache
                CacheExpiry.ExpireProcessRelatedCache()

                ' Close the conn
                If Not clsADO Is Nothing Then clsADO.CloseConn()
                clsADO.Dispose()
            End Try

            ' Failures are recorded on the result rather than rethrown, so callers must check it.
            Return result
        Finally
            ' In the outer Finally so the hourglass is hidden even if building the result or
            ' connecting throws.
            TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Appends each message on its own line, in arrival order.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        ' Proc PRINT/DEBUG statements are captured in the 'InfoMessage' event, and fired as we are executing the command IF executing in Debug Configuration
        ' This event simply captures the string message and builds up a StringBuilder object which we add to the ProcResult upon completion
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class
End Namespace
