' Runs the usp_ProcessWinScreen_SortOrder stored procedure and reports the outcome as a
' ProcResult. Execute opens a connection from the stored credentials, runs the procedure with no
' parameters, and finalises the result with its start time and any error. Server info messages are
' routed by Proc_InfoMessage into a StringBuilder that Execute resets on each call. The hourglass
' callbacks wrap the whole call. Process-related cache is expired whether or not the procedure
' succeeds.
Imports Microsoft.Data.SqlClient
Imports System.Text

Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Constants.Enums

Namespace DAL.Silos.WinScreen_SortOrder
Public Class API

#Region "Properties"

    ''' <summary>
    ''' Used to open a fresh connection on every Execute.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    'Cache
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String
    ''' <summary>
    ''' True only when exactly one cached item has this id; none or duplicates give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id)).Count = 1
        End Get
    End Property

#End Region

#Region "Transaction Methods"

    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
        CacheItemList = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        CacheName = "WinScreen_SortOrder"
        _appDbCredentials = appDbCredentials
    End Sub


    
    ''' <summary>
    ''' Execute the procedure with the PARAMETER VALIDATION and CACHE checks.  Execution involves
    '''   - populating the procedure parameters from the form if null or invalid
    '''   - executing the procedure
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Execute() As ProcResult
        ' Stays empty, so the procedure runs without arguments; the same list is recorded on the
        ' result.
        Dim parameters As New System.Collections.Generic.List(Of SqlParameter)
        Dim errorMessage As String = Nothing 'string only, parameter validation condition not used
        ' Updated before execution, so failed calls still count as activity.
        RENNONOR.LastActivityDateTime = Date.Now

        ' This outer Finally hides the hourglass on every exit path.
        Try
            Dim result As New ProcResult With {.ProcName = "usp_ProcessWinScreen_SortOrder",
                .RootName = "WinScreen_SortOrder",
                    .Parameters = parameters, .ProcType = ProcType.PROCESS}

            If RENNONOR.ShowDALHourGlass IsNot Nothing Then RENNONOR.ShowDALHourGlass.Invoke()

            Dim db As New Framework.Connection
            Dim cmd As New SqlCommand

            Dim startTicks As Int64 = Date.Now.Ticks
            _infoMessage = New StringBuilder
            Try
                ' OpenConn returns False on failure; the thrown exception is caught below and
                ' recorded in the result instead of escaping.
                If db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                             _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(db.ConnectionError)
                End If

                cmd.Connection = db.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessWinScreen_SortOrder)
                cmd.CommandText = result.ProcName

                cmd.Parameters.AddRange(parameters.ToArray)

                ' Attached before execution so messages raised while the procedure runs land in
                ' _infoMessage.
                AddHandler cmd.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

                cmd.ExecuteNonQuery()

                ' Only non-web callers save the web cache expiry for this procedure.
                If RENNONOR.IsWeb = False Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_ProcessWinScreen_SortOrder)

                result.Finalise(errorMessage, startTicks)

            Catch ex As SqlException
                ' SQL errors and other exceptions go to different Finalise argument positions.
                result.Finalise(errorMessage, startTicks, , , ex, False)
            Catch ex As Exception
                result.Finalise(errorMessage, startTicks, , ex, , False)
            Finally
                ' Set in Finally so the messages reach the caller on failure too.
                result.Information = _infoMessage

                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Runs after both success and failure.
                CacheExpiry.ExpireProcessRelatedCache()

                If db IsNot Nothing Then db.CloseConn()

                db.Dispose()
            End Try

            Return result
        Finally
            If RENNONOR.HideDALHourGlass IsNot Nothing Then RENNONOR.HideDALHourGlass.Invoke()
        End Try
    End Function

#End Region

#Region "Common Methods"

    ''' <summary>
    ''' Appends each server message on its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class
End Namespace
