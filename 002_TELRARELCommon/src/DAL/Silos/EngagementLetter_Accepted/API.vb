' Runs usp_ProcessEngagementLetter_Accepted for one engagement letter and returns a ProcResult
' that also carries any informational messages the server sent during the call. Execute attaches
' Proc_InfoMessage to the connection before running the command and detaches it afterwards. The
' messages are collected in the _infoMessage builder that both methods share. Whatever the
' outcome, the process-related caches are expired through CacheExpiry before the connection
' closes.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.EngagementLetter_Accepted
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Reset at the start of every Execute and filled by Proc_InfoMessage while the command runs.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "EngagementLetter_Accepted"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' True only when exactly one cached item has this ID, so zero matches or duplicates give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            Dim i = 0

            i = (From item In CacheItemList Where item.CacheItemID = id).Count
            Return (i = 1)
        End Get
    End Property

    Public Function Execute(Optional EngagementLetterID As Integer? = Nothing) As ProcResult

        Dim params As New List(Of Sqlparameter)
        Dim exitMessage As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            params.Add(ParameterHelper.CreateParameter("EngagementLetterID", SqlDbType.Int, ParameterDirection.Input, EngagementLetterID))

            Dim procResult As New ProcResult
            procResult.ProcName = "usp_ProcessEngagementLetter_Accepted"
            procResult.RootName = "EngagementLetter_Accepted"
            procResult.Parameters = params
            procResult.ProcType = Constants.Enums.ProcType.PROCESS


            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim dba As New Framework.Connection
            Dim cmd As New SqlCommand
            Dim startTick = Date.Now.Ticks
            _infoMessage = New Text.StringBuilder

            Try

                '//make sure the database connection opened successfully
                If Not dba.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dba.ConnectionError)

                '//create a command object
                cmd.Connection = dba.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(ProcItems.[usp_ProcessEngagementLetter_Accepted])
                cmd.CommandText = procResult.ProcName

                '//add parameters to command, which will be passed to the stored procedure
                cmd.Parameters.AddRange(params.ToArray())

                '//execute the sql command
                ' The handler is attached before execution so that messages raised during the call
                ' are captured.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()
                ' Reached only after ExecuteNonQuery returns without error, and only when
                ' RENNONOR.IsWeb is False. A failed run therefore saves nothing through
                ' DBWebCacheExpiry.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(ProcItems.[usp_ProcessEngagementLetter_Accepted])

                '//return the result
                procResult.Finalise(exitMessage, startTick)
            Catch sqlEx As SqlException
                procResult.Finalise(exitMessage, startTick, sqlException:=sqlEx)
            Catch ex As Exception
                procResult.Finalise(exitMessage, startTick, ex:=ex)
            Finally
                ' Copied in every path, so a failed run still returns whatever messages arrived
                ' before the error.
                procResult.Information = _infoMessage
                ' Connection is still Nothing if OpenConn failed before it was assigned, hence the
                ' guard before removing the handler.
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                CacheExpiry.ExpireProcessRelatedCache()
                If dba IsNot Nothing Then dba.CloseConn()
                dba.Dispose()
            End Try

            Return procResult

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function
    ''' <summary>
    ''' Appends each server message on its own line. It fires only while the handler is attached
    ''' during Execute.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class
End Namespace
