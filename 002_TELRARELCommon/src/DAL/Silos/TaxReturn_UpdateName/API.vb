Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Text
Imports TELRAREL.Common.DAL.Silos
Imports System.Linq.Enumerable

Namespace DAL.Silos.TaxReturn_UpdateName
''' <summary>
''' Runs the tax-return name-update process procedure for a client after user, role and row security
''' checks. It returns a ProcResult and no data rows.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Collects server info messages for the current Execute call; it is replaced before each
    ''' database call and handed to ProcResult.Information.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)  ' << a blocking collection is a thread safe way of reading/writing to a list

    Friend Property CacheName As String = "TaxReturn_UpdateName"

    ''' <summary>
    ''' True only when exactly one cached item has the ID: two items with ID 5 give a count of 2 and
    ''' so return False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Parameters are built first, then the security gates run in order. Each failed gate returns
    ''' early with a finalised ProcResult. Only then is the procedure executed. The outer Finally
    ''' hides the hourglass on every path, including the early returns.
    ''' </summary>
    Public Overloads Function Execute(Optional ClientID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As ProcResult
        Dim parList As New List(Of SqlParameter)
        Dim UserName As String = Nothing
        Dim ProcResult As ProcResult

        ' Activity time is recorded before any check, so rejected calls still count as activity.
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' Build parameter list
            '
            parList.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            parList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            ProcResult = New ProcResult With
            {
                .ProcName = "usp_ProcessTaxReturn_UpdateName",
                .RootName = "TaxReturn_UpdateName",
                .Parameters = parList,
                .ProcType = Constants.Enums.ProcType.PROCESS
        }

            ' Immediately fail if row security is turned on and WebUID is not passed in.
            '
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ' This path returns before any user lookup or connection; it is the only Finalise
                ' call here that passes True as its last argument.
                ProcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return ProcResult
            End If

            Dim cacheItem As CacheItem

            ' Security check - preemptively checks whether current user has roleid and rowid permission to get data
            ' (only applicable when WebUID is passed in).
            '
            If WebUID.HasValue Then

                ' Read user info
                '
                cacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not cacheItem.Success Then
                    ProcResult.Finalise(UserName, Nothing, cacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ProcResult
                End If
                ' The user name comes from the first row of the user lookup and is passed to every
                ' later Finalise call.
                UserName = cacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

                ' Role security check for full access on write
                '
                cacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(536, cacheItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                ' The role check reads USERROLEID from the user row while evaluating its
                ' arguments, before cacheItem is overwritten with the role result.
                If Not cacheItem.Success Then
                    ProcResult.Finalise(UserName, Nothing, cacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ProcResult
                End If

                ' An empty role result means the role lacks full access, so the write is refused.
                If GeneralHelpers.IsEmpty(cacheItem.Data) Then
                    ProcResult.Finalise(UserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return ProcResult
                End If

                ' Row Security Check
                '
                cacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not cacheItem.Success Then
                    ProcResult.Finalise(UserName, Nothing, cacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ProcResult
                End If

                ' An empty row-security result means the user cannot edit this ClientID.
                If GeneralHelpers.IsEmpty(cacheItem.Data) Then
                    ProcResult.Finalise(UserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return ProcResult
                End If

            End If

            ' Invoked only when a handler is set; the matching hide call is in the outer Finally.
            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim Connection As New Connection
            Dim Cmd As New SqlCommand
            ' Taken before the connection opens, so the start point passed to Finalise also covers
            ' connection time.
            Dim ProcStartTicks As Long = Date.Now.Ticks

            _infoMessage = New StringBuilder
            Try
                ' A failed open is turned into an exception carrying the connection error, which
                ' the general Catch below reports.
                If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(Connection.ConnectionError)
                End If

                Cmd.Connection = Connection.Conn
                Cmd.CommandType = CommandType.StoredProcedure
                ' The timeout is looked up for this procedure rather than using the command
                ' default.
                Cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessTaxReturn_UpdateName)

                Cmd.CommandText = ProcResult.ProcName
                Cmd.Parameters.AddRange(parList.ToArray)

                ' The handler is attached before execution so informational messages raised by the
                ' procedure reach _infoMessage; it is removed in Finally.
                AddHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                Cmd.ExecuteNonQuery()

                If Not RENNONOR.IsWeb Then
                    ' Only non-web callers set this flag.
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_ProcessTaxReturn_UpdateName) ' << sets a flag for the web server to expire cache for this cache name
                End If

                ProcResult.Finalise(UserName, ProcStartTicks, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
                ' SQL errors go into a different Finalise argument than other exceptions, so
                ' callers can tell them apart.
                ProcResult.Finalise(UserName, ProcStartTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                ProcResult.Finalise(UserName, ProcStartTicks, Nothing, ex, Nothing, False)
            Finally
                ' Set on success and failure alike, so any messages gathered before an error are
                ' kept.
                ProcResult.Information = _infoMessage
                If Not Cmd.Connection Is Nothing Then
                    ' Cmd.Connection is still Nothing when the open failed, because it is assigned
                    ' only after a successful open.
                    RemoveHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                ' Process-related cache is expired after every attempt, whether or not the
                ' procedure succeeded.
                CacheExpiry.ExpireProcessRelatedCache()

                If Not Connection Is Nothing Then Connection.CloseConn()
                Connection.Dispose()
            End Try

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

        Return ProcResult

    End Function

    ''' <summary>
    ''' Each info message from the connection is added as its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
