' Runs the usp_ProcessTaxReturn_Copy stored procedure as a process call, but first checks that the
' WebUID resolves to a user, that the user's role passes DBUserRoleSecurity_IsFullAccess, and that
' the user has row security for the given client. Execute builds the parameter list and a
' ProcResult up front, and returns early through Finalise when any check fails. It then opens a
' connection from the constructor's credentials and runs the command. Server info messages are
' collected by Proc_InfoMessage into a builder that both methods share, and that builder is handed
' back on the result. Cache expiry work follows the command, and the hourglass hooks bracket the
' call.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_Copy
  Public Class API

#Region "Private"
    Private _CacheItemList As BlockingCollection(Of DAL.Framework.CacheItem)
    Private _CacheName As String
    Private _infoMessage As Text.StringBuilder
    ''' <summary>
    ''' Set once in the constructor and read on every Execute to open the connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As BlockingCollection(Of DAL.Framework.CacheItem)
      Get
        Return _CacheItemList
      End Get
      Set(value As BlockingCollection(Of DAL.Framework.CacheItem))
        _CacheItemList = value
      End Set
    End Property
    Friend Property CacheName As String
      Get
        Return _CacheName
      End Get
      Set(value As String)
        _CacheName = value
      End Set
    End Property
#End Region

#Region "Public"
    ''' <summary>
    ''' True only when exactly one cached item has this ID, so no match and duplicate IDs both give
    ''' False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
      End Get
    End Property
#End Region

    Public Sub New(appDbCredentials As AppDBCredentials)
      CacheItemList = New BlockingCollection(Of DAL.Framework.CacheItem)
      CacheName = "TaxReturn_Copy"
      _appDbCredentials = appDbCredentials
    End Sub

#Region "Execute"
    Public Function Execute(Optional FromTaxReturnID As Nullable(Of Integer) = Nothing, Optional WebUID As Nullable(Of Integer) = Nothing, Optional ToTaxReturnID As Nullable(Of Integer) = Nothing, Optional ClientID As Nullable(Of Integer) = Nothing) As ProcResult
      Dim sqlParams As New List(Of SqlParameter)
      Dim currentUsername As String = Nothing

      ' The activity time is stamped before validation, so a call that is rejected still counts as
      ' activity.
      RENNONOR.LastActivityDateTime = Date.Now

      Try

        'populate params
        sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("FromTaxReturnID", Data.SqlDbType.Int, Data.ParameterDirection.Input, FromTaxReturnID))
        sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", Data.SqlDbType.Int, Data.ParameterDirection.Input, WebUID))
        sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("ToTaxReturnID", Data.SqlDbType.Int, Data.ParameterDirection.Input, ToTaxReturnID))

        'exec proc
        Dim result As New ProcResult With {
          .ProcName = "usp_ProcessTaxReturn_Copy",
          .RootName = "TaxReturn_Copy",
          .Parameters = sqlParams,
          .ProcType = DAL.Constants.Enums.ProcType.PROCESS
        }

        'validation
        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          ' In row-security mode, a call with no WebUID is finalised here without touching the
          ' database. Without row security, a missing WebUID skips all three checks below.
          result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return result
        Else
          If WebUID IsNot Nothing Then
            'get current username
            Dim dbUserResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
            If dbUserResult.Success = False Then
              result.Finalise(currentUsername, Nothing, dbUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
              Return result
            Else
              ' Rows(0) relies on a successful lookup returning at least one user row. That row's
              ' role ID is read again below for the permission check.
              currentUsername = dbUserResult.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If
            'Check role permissions
            dbUserResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbUserResult.Data.Rows(0).Field(Of Integer)(DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))
            If dbUserResult.Success = False Then
              result.Finalise(currentUsername, Nothing, dbUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
              Return result
            Else
              ' A successful query that returns an empty table means no permission, and it is
              ' reported as a failure with a fixed message.
              If GeneralHelpers.IsEmpty(dbUserResult.Data) Then
                result.Finalise(currentUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                Return result
              End If
            End If

            'Check row security for this client
            dbUserResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
            If dbUserResult.Success = False Then
              result.Finalise(currentUsername, Nothing, dbUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
              Return result
            Else
              If GeneralHelpers.IsEmpty(dbUserResult.Data) Then
                result.Finalise(currentUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                Return result
              End If
            End If
          End If

        End If

        'show hour glass
        RENNONOR.ShowDALHourGlass?.Invoke()

        'get database connection
        Dim conn As New Connection
        Dim sqlCmd As New SqlCommand
        Dim startTime As Long = Date.Now.Ticks

        ' A new builder is created for each call. Proc_InfoMessage fills it while the command
        ' runs, and Finally copies it to result.Information.
        _infoMessage = New Text.StringBuilder
        Try

          If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            ' A failed open is turned into an exception so that the general Catch below finalises
            ' the result with it.
            Throw New Exception(conn.ConnectionError)
          End If

          'Create SQLCMD
          sqlCmd.Connection = conn.Conn
          sqlCmd.CommandType = CommandType.StoredProcedure
          ' The timeout comes from the setting stored for TaxReturn_Copy.
          sqlCmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBWebCacheProcsEL.TaxReturn_Copy)
          sqlCmd.CommandText = result.ProcName
          sqlCmd.Parameters.AddRange(sqlParams.ToArray)
          ' The handler is attached before execution so that messages raised by the procedure are
          ' captured. Finally removes it, so the connection keeps no delegate pointing at this
          ' instance.
          AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          'run command
          sqlCmd.ExecuteNonQuery()

          'Cache Expiry Purging
          If RENNONOR.IsWeb = False Then
            ' An expiry record for this procedure is saved only outside the web host.
            ' ExpireProcessRelatedCache in Finally runs in every case, including failures.
            RENNONOR.DataLayer.DBWebCacheExpiry.Save(CInt(DAL.Constants.Enums.DBWebCacheProcsEL.TaxReturn_Copy))
          End If

          result.Finalise(currentUsername, startTime)

        Catch ex As SqlException
          ' SqlException is passed in its own argument slot and is caught ahead of the general
          ' Exception catch, which would otherwise absorb it.
          result.Finalise(currentUsername, startTime, , , ex)
        Catch ex As Exception
          result.Finalise(currentUsername, startTime, , ex)
        Finally
          result.Information = _infoMessage
          If sqlCmd.Connection IsNot Nothing Then RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          CacheExpiry.ExpireProcessRelatedCache()
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
        End Try

        Return result

      Finally
        ' Runs on every exit, including the early validation returns, so the hide hook fires even
        ' when the show hook never did.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Appends each server message as its own line to the builder of the Execute call in progress.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub
#End Region

  End Class
End Namespace
