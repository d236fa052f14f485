Imports System.Data.SqlTypes
Imports Microsoft.Data.SqlClient
Imports System.Text
Imports System.Collections.Concurrent
Imports System.Linq
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants

Namespace DAL.Silos.EngagementLetter_ReadyToSend

#Region "API"

'API Class starts here
Public Class API

#Region "Declarations"

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced at the start of each Execute and filled by Proc_InfoMessage. It holds the messages
    ''' of the latest call on this instance.
    ''' </summary>
    Private _infoMessage As StringBuilder

#Region "Cache"

    Friend Property CacheItemList() As New BlockingCollection(Of CacheItem)
    Friend Property CacheName() As String = "EngagementLetter_ReadyToSend"

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this ID. No match or a duplicate ID gives
            ' False.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#End Region

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' A SqlException or other exception in the inner Try is recorded on the returned ProcResult
    ''' through Finalise, not thrown.
    ''' </summary>
    Public Function Execute(Optional ByVal EngagementLetterID As Integer? = Nothing, Optional ByVal Undo As Boolean = False) As ProcResult

        Dim Parameters As New List(Of SqlParameter)
        Dim ErrorDetail As String = Nothing

        'Set the SPARC start time
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            'Set up the parameters and pull info out for the Info Logging
            Parameters.Add(ParameterHelper.CreateParameter("EngagementLetterID", SqlDbType.Int, ParameterDirection.Input, EngagementLetterID))
            Parameters.Add(ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

            'Create the proc result for integration and update with the parameter info
            Dim result As New ProcResult With {.ProcName = "usp_ProcessEngagementLetter_ReadyToSend", .RootName = "EngagementLetter_ReadyToSend", .Parameters = Parameters, .ProcType = Enums.ProcType.PROCESS}

            'Show an hour glass on the UI assuming that it isnt silo cache being refreshed
            RENNONOR.ShowDALHourGlass?.Invoke()

            'Execute the proc and capture the data
            Dim conn As New Connection
            Dim cmd As New SqlCommand
            Dim startTicks As Long = Date.Now.Ticks

            Try
                _infoMessage = New StringBuilder
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessEngagementLetter_ReadyToSend)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(Parameters.ToArray)

                'Capture, parse the info messages and set the result
                ' The handler is attached after the new StringBuilder is created, so messages
                ' raised during ExecuteNonQuery go into it. It is detached in Finally so it does
                ' not stay on the connection.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()
                result.Finalise(ErrorDetail, startTicks)

            Catch sqlEX As SqlException
                result.Finalise(ErrorDetail, startTicks, , , sqlEX)

            Catch ex As Exception
                result.Finalise(ErrorDetail, startTicks, , ex)

            Finally
                ' This block runs on success and on failure. The price and letter silos are
                ' therefore cleared and reload even when the proc failed.
                result.Information = _infoMessage
                If cmd?.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' Clear down the cache
                CacheExpiry.ExpireProcessRelatedCache()

                'Close connection after repository executed
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()

            End Try

            ' The outer Finally hides the hour glass after the result is returned, pairing with
            ' the Show call above.
            Return result

        Finally

            'Hide an hour glass on the UI assuming that it isnt silo cache being refreshed
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

#Region "Proc Info Messages"

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class

#End Region

#Region "CacheExpiry"

Public Class CacheExpiry
    ''' <summary>
    ''' Empties every cached item of these seven silos, whatever parameters each item was cached
    ''' under.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientPrice_PrevYear.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear()

    End Sub
End Class

#End Region

End Namespace
