' Runs the usp_ProcessTaxReturn_CalcTotals stored procedure as a process call that returns no
' rows, and wraps the outcome in a ProcResult. Execute builds the input parameters and enforces
' the row-security switch. It then checks role and row security for the WebUID before opening a
' connection, and any failed check finalises and returns the result without touching the database.
' While the command runs, Proc_InfoMessage collects server info messages into a StringBuilder that
' is attached to the result. Afterwards process-related cache entries are expired, and the
' hourglass callback is hidden on every exit path.
Option Strict Off

Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports System.Text

Namespace DAL.Silos.TaxReturn_CalcTotals
Public Class API

#Region "Private Variables"
    ''' <summary>
    ''' Server, database and login used to open a fresh connection on every Execute call; set once
    ''' by the constructor and never replaced.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced with a new builder at the start of each database call, filled by Proc_InfoMessage,
    ''' then handed to ProcResult.Information.
    ''' </summary>
    Private _infoMessage As StringBuilder
#End Region

#Region "Internal Properties"
    ''' <summary>
    ''' Thread-safe collection of cached items searched by CacheExists; nothing in this class adds
    ''' to it.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "TaxReturn_CalcTotals"
#End Region

#Region "Public Properties"
    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            ' True only when exactly one item has the given CacheItemID, so no match and duplicate
            ' matches both give False. As the default property it can be read as api(id).
            Return CacheItemList.Where(Function(item As Framework.CacheItem) item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Call this method to execute the Proc
    ''' </summary>
    ''' <returns>
    ''' ProcResult:
    ''' If PROCESS:
    ''' a success flag, typically 'true' unless an exception occurred, plus the ExtendedErrorMessage
    ''' If SELECT:
    ''' a success flag, typically 'true' unless an exception occurred, plus the ExtendedErrorMessage,
    ''' and a FullDataSet property containing multiple result Datatables
    ''' </returns>
    ''' <remarks></remarks>
    Public Function Execute(Optional ByVal TaxReturnID As Nullable(Of Int32) = Nothing, Optional ByVal WebUID As Int32? = Nothing, Optional ByVal IsSystem As Boolean = False, Optional ByVal ClientID As Nullable(Of Int32) = Nothing) As ProcResult

        ' The same list is given to the ProcResult and added to the SqlCommand, so the result
        ' reports exactly the parameters that were sent.
        Dim sqlParameters As New List(Of SqlParameter)
        Dim procResult As ProcResult
        ' Stays Nothing until the user lookup returns a composite user name, so failures before
        ' that point finalise with Nothing.
        Dim overrideWebUID As String = Nothing

        'Track last DAL Activity
        RENNONOR.LastActivityDateTime = DateTime.Now

        ' ==========================================================================================================================================================
        ' Set any hourglasses as necessary for the client business layer calling code context
        ' ==========================================================================================================================================================
        Try

            ' ==========================================================================================================================================================
            ' Start to build the SQL Parameters
            ' ==========================================================================================================================================================
            sqlParameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            ' ClientID is not sent to the procedure; it is used only for the row-security lookup
            ' below.
            sqlParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
            sqlParameters.Add(ParameterHelper.CreateParameter("IsSystem", SqlDbType.Bit, ParameterDirection.Input, IsSystem))

            ' ==========================================================================================================================================================
            ' Set up the Proc Result, the ProcName, and the paramters
            ' ==========================================================================================================================================================
            procResult = New ProcResult With {.ProcName = "usp_ProcessTaxReturn_CalcTotals", .RootName = "TaxReturn_CalcTotals", .Parameters = sqlParameters, .ProcType = Enums.ProcType.PROCESS}

            ' ==========================================================================================================================================================
            ' Check if User is passed as per usual webuid security requirement
            ' If it is not and and the app is a web app, finalise the proc result and return 
            ' ==========================================================================================================================================================
            If RENNONOR.IsRowSecurity Then
                ' With row security switched on, a call without a WebUID is finalised with its
                ' last flag set and returned before any security lookup or database call.
                If Not WebUID.HasValue Then
                    procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return procResult
                End If
            End If

            ' ==========================================================================================================================================================
            ' Validate the WebUID user Role Security and Row Security
            ' ==========================================================================================================================================================
            If WebUID.HasValue Then
                Dim cache As Framework.CacheItem

                'First do role security
                cache = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                ' A failed lookup passes its ExtendedErrorMessage into the result as the error
                ' text.
                If Not cache.Success Then
                    procResult.Finalise(overrideWebUID, Nothing, cache.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return procResult
                Else
                    ' Assumes a successful lookup has at least one row; the first row's composite
                    ' user name is carried into every later Finalise call.
                    overrideWebUID = cache.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                'then check full access
                cache = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(536, CType(cache.Data.Rows(0).Field(Of Int32)(DBUser_DALSecurity.Fields.USERROLEID), Int32?))
                If Not cache.Success Then
                    procResult.Finalise(overrideWebUID, Nothing, cache.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return procResult
                Else
                    If GeneralHelpers.IsEmpty(cache.Data) Then
                        procResult.Finalise(overrideWebUID, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return procResult
                    End If
                End If

                'then finally do row security
                cache = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                ' Row security is checked for the given ClientID and WebUID; as with roles, a
                ' successful but empty result means the user may not edit this data.
                If Not cache.Success Then
                    procResult.Finalise(overrideWebUID, Nothing, cache.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return procResult
                Else
                    If GeneralHelpers.IsEmpty(cache.Data) Then
                        procResult.Finalise(overrideWebUID, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return procResult
                    End If
                End If
            End If

            ' ==========================================================================================================================================================
            ' Show the hourglass for Web - assume if theres a webuid that we have to show the hourglass
            ' Dont show for interactive mode on 'queue jobs' running on the server
            ' ==========================================================================================================================================================
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' ==========================================================================================================================================================
            ' Create a connection and command object
            ' ==========================================================================================================================================================
            Dim conn As New Connection
            Dim sqlcmd As New SqlCommand
            ' Start timestamp taken before the connection opens and passed to each Finalise in the
            ' database section.
            Dim ticks As Int64 = DateTime.Now.Ticks

            ' Created before the handler is attached, so Proc_InfoMessage has a builder to append
            ' to for this call.
            _infoMessage = New StringBuilder
            ' ==========================================================================================================================================================
            ' Start the try catch and make the call
            ' ==========================================================================================================================================================
            Try

                ' open the connection
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    ' Turning a failed open into an exception routes it through the generic Catch
                    ' below, so the connection error reaches Finalise as an exception.
                    Throw New Exception(conn.ConnectionError)
                End If
                sqlcmd.Connection = conn.Conn

                sqlcmd.CommandType = CommandType.StoredProcedure
                ' The timeout comes from a per-procedure setting looked up by the procedure's enum
                ' value.
                sqlcmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessTaxReturn_CalcTotals)
                sqlcmd.CommandText = procResult.ProcName
                sqlcmd.Parameters.AddRange(sqlParameters.ToArray)

                ' Attached before execution so PRINT and informational messages raised by the
                ' procedure are captured.
                AddHandler sqlcmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                sqlcmd.ExecuteNonQuery()

                ' Only non-web callers record a web-cache expiry for this procedure.
                If Not RENNONOR.IsWeb Then
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_ProcessTaxReturn_CalcTotals)
                End If

                procResult.Finalise(overrideWebUID, ticks, Nothing, Nothing, Nothing, False)

                ' Exit Try jumps to the Finally block, skipping both Catch handlers.
                Exit Try
            Catch sql As SqlException
                ' SQL errors and other errors go into different Finalise arguments, so the result
                ' can tell them apart.
                procResult.Finalise(overrideWebUID, ticks, Nothing, Nothing, sql, False)
            Catch ex As Exception
                procResult.Finalise(overrideWebUID, ticks, Nothing, ex, Nothing, False)
            Finally
                ' Runs on success and failure alike, so captured messages are attached even when
                ' the procedure raised an error.
                procResult.Information = _infoMessage
                If sqlcmd.Connection IsNot Nothing Then
                    ' The handler is detached before the connection is closed and disposed.
                    RemoveHandler sqlcmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Process-related cache is expired even when the call failed.
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try
            ' ==========================================================================================================================================================

            ' ==========================================================================================================================================================
            ' Return the lot
            ' ==========================================================================================================================================================
            Return procResult
        Finally
            ' The outer Finally hides the hourglass on every exit, including the early security
            ' returns and any exception from the security lookups, which this method does not
            ' catch. The ?. call does nothing when no callback is set.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

#Region "Private Methods"
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        ' Appends each server message on its own line to the builder created for the current call.
        _infoMessage.AppendLine(e.Message)
    End Sub
#End Region

End Class
End Namespace
