Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.DBWebCacheExpiry
''' <summary>
''' Records in the database that the data behind a procedure has changed, so that other
''' processes sharing the database can expire their own caches. Every save, delete and process
''' outside the web calls Save with its procedure ID.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBWebCacheExpiry"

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
    ''' Saves the expiry entry for one procedure ID, which callers pass first or name id or
    ''' ProcLogID. The callers run this inside their own Try or Finally blocks, so a failure is only
    ''' recorded in the result and never thrown. It neither expires caches nor saves another expiry
    ''' entry itself.
    ''' </summary>
    Public Function Save(Optional id As Integer? = Nothing, Optional ProcLogID As Integer? = Nothing) As ProcResult
        Dim paramList As New List(Of SqlParameter)
        paramList.Add(ParameterHelper.CreateParameter("ProcID", SqlDbType.Int, ParameterDirection.Input, If(id, ProcLogID)))

        Dim procResult As New ProcResult() With {.ProcName = "usp_System_SaveDBWebCacheExpiry",
                                                 .RootName = "DBWebCacheExpiry",
                                                 .Parameters = paramList,
                                                 .ProcType = Enums.ProcType.SAVE}

        Dim conn As New Connection
        Dim cmd As New SqlCommand
        Dim startTicks As Long = Date.Now.Ticks
        Try
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                Throw New Exception(conn.ConnectionError)
            End If

            cmd.Connection = conn.Conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_System_SaveDBWebCacheExpiry)
            cmd.CommandText = procResult.ProcName
            cmd.Parameters.AddRange(paramList.ToArray)
            cmd.ExecuteNonQuery()

            procResult.Finalise(Nothing, startTicks, Nothing)
        Catch sex As SqlException
            procResult.Finalise(Nothing, startTicks, Nothing, Nothing, sex)
        Catch ex As Exception
            procResult.Finalise(Nothing, startTicks, Nothing, ex)
        Finally
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
        End Try
        Return procResult
    End Function

End Class
End Namespace
