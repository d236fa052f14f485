' Runs the usp_ProcessClient_UpdateName stored procedure after optional permission checks, and
' reports every outcome through a ProcResult instead of throwing. When a WebUID is given, Execute
' checks the user record, then role access, then row access, and stops at the first failure. The
' user record supplies the composite user name and the role ID used by the later checks. It then
' opens a connection, runs the procedure with TaxReturnID and WebUID, and collects server info
' messages through Proc_InfoMessage into the shared _infoMessage builder.
Imports TELRAREL.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports TELRAREL.Common.DAL.Constants
Imports System.Text
Imports TELRAREL.Common.DAL.Silos.DBUser_DALSecurity

Namespace DAL.Silos.Client_UpdateName
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Recreated at the start of each database call in Execute, filled by Proc_InfoMessage and
    ''' attached to the result.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "Client_UpdateName"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this ID, so both no match and duplicate
            ' IDs give False.
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult

        Dim sqlParams = New List(Of SqlParameter)
        Dim compositeUserName As String = Nothing
        ' Set before any check, so calls rejected for permissions still update the activity time.
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            sqlParams.Add(CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            sqlParams.Add(CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim pr = New ProcResult() With {.ProcName = "usp_ProcessClient_UpdateName", .RootName = "Client_UpdateName", .Parameters = sqlParams, .ProcType = Enums.ProcType.PROCESS}
            ' Under row security a call without a WebUID cannot be checked, so it ends here
            ' without reaching the database. The last Finalise argument is True only on this path.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                pr.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return pr
            End If

            If WebUID.HasValue Then

                'Does the current user have role security permissions to edit
                Dim checkUsage = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not checkUsage.Success Then
                    pr.Finalise(compositeUserName, Nothing, checkUsage.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return pr
                End If
                ' Row 0 of the user record supplies the name stamped on every later result and the
                ' role ID for the next check.
                compositeUserName = checkUsage.Data.Rows(0).Field(Of String)(Fields.COMPOSITEUSERNAME)

                '... does the current user have role security permissions to edit?
                checkUsage = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, checkUsage.Data.Rows(0).Field(Of Integer)(Fields.USERROLEID))
                If Not checkUsage.Success Then
                    pr.Finalise(compositeUserName, Nothing, checkUsage.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return pr
                End If
                ' A successful query that returns no rows means no access, which is separate from
                ' the query failure handled above.
                If GeneralHelpers.IsEmpty(checkUsage.Data) Then
                    pr.Finalise(compositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return pr
                End If

                '... does the current user have row security permissions to edit?
                checkUsage = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not checkUsage.Success Then
                    pr.Finalise(compositeUserName, Nothing, checkUsage.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return pr
                End If
                If GeneralHelpers.IsEmpty(checkUsage.Data) Then
                    pr.Finalise(compositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return pr
                End If

            End If

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn = New Connection
            Dim cmd = New SqlCommand
            ' These ticks are taken before the connection opens and passed to Finalise on every
            ' database outcome, so connection time counts.
            Dim start As Long = Date.Now.Ticks
            _infoMessage = New StringBuilder
            Try
                ' A failed open is raised as an exception so the general Catch below records it in
                ' the result.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                cmd.Connection = conn.Conn

                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessClient_UpdateName)
                cmd.CommandText = pr.ProcName
                cmd.Parameters.AddRange(sqlParams.ToArray)

                ' Attached before execution so that messages raised while the procedure runs are
                ' captured.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                cmd.ExecuteNonQuery()

                ' Skipped when the procedure throws, so the expiry is saved only after a
                ' successful run outside the web context.
                If Not IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_ProcessClient_UpdateName)

                pr.Finalise(compositeUserName, start, Nothing, Nothing, Nothing, False)

            Catch sx As SqlException
                ' SQL errors and other exceptions go into different Finalise arguments, and
                ' neither is rethrown.
                pr.Finalise(compositeUserName, start, Nothing, Nothing, sx, False)

            Catch ex As Exception
                pr.Finalise(compositeUserName, start, Nothing, ex, Nothing, False)

            Finally
                ' Messages are attached even when the call failed.
                pr.Information = _infoMessage

                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' Runs after both success and failure.
                CacheExpiry.ExpireProcessRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()

            End Try

            Return pr

        Finally
            ' Runs on every return, including the early permission failures that return before the
            ' hourglass is shown.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try
    End Function

    ''' <summary>
    ''' Appends each message raised on the connection during the command as its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
