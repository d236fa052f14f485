' Runs the client price insert stored procedure for an optional calendar year and reports the
' outcome as a ProcResult, including any informational messages the procedure prints. Execute
' opens its own connection from the credentials given to the constructor and sends the
' connection's InfoMessage events to a per-instance StringBuilder. Afterwards it clears the
' related caches through CacheExpiry, whether or not the call succeeded. That sweep covers one
' list more than the ClientPrice save and delete expiries: the engagement letter terms-email
' check. The hourglass callbacks bracket the whole call.
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.ClientPrice_Insert
Public Class API
#Region "CONSTR"
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "CACHE ITEM LIST"
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientPrice_Insert"

#Region "Check if cache exists by CacheItemID"
    ''' <summary>
    ''' True only when exactly one cached entry carries the given CacheItemID; no entry or a
    ''' duplicate both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#End Region

#Region "EXECUTE INSERT PROC"
    Public Function Execute(
                        Optional CalendarYear? As Integer = Nothing
                       ) As Framework.ProcResult
        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim errorMessage As String = Nothing
        ' Stamped before anything else, so the activity time moves even when the call later fails.
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            parameters.Add(ParameterHelper.CreateParameter("CalendarYear", SqlDbType.Int, ParameterDirection.Input, CalendarYear))
            Dim result As Framework.ProcResult = New Framework.ProcResult With {.ProcName = "usp_ProcessClientPrice_Insert", .RootName = "ClientPrice_Insert", .Parameters = parameters, .ProcType = ProcType.Process}

#Region "Open Connection"
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim connection As New Connection
            Dim cmd As New SqlClient.SqlCommand
            ' Start tick count, passed to each Finalise call below.
            Dim interval As Long = DateTime.Now.Ticks
            ' Reset on each call; Proc_InfoMessage appends to whichever builder this field holds
            ' at that moment.
            _Infomessage = New Text.StringBuilder ''<-- This is a way to hook into the SPs info messages
            Try
                ' Open Database connection
                If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(connection.ConnectionError)
                End If
                ' Create Command
                cmd.Connection = connection.Conn
                cmd.CommandType = CommandType.StoredProcedure
                ' The timeout comes from per-procedure configuration rather than the command
                ' default.
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientPrice_Insert)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(parameters.ToArray)
                ' Removed again in Finally, so repeated calls do not stack handlers on the same
                ' connection object.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage ''<-- This is a way to hook into the SPs info messages
                ' Execute Command
                cmd.ExecuteNonQuery()
                result.Finalise(errorMessage, interval, Nothing, Nothing, Nothing, False)
            Catch sqlex As SqlClient.SqlException
                ' SQL errors and other exceptions go to different Finalise arguments, so the
                ' result can tell them apart; nothing is rethrown to the caller.
                result.Finalise(errorMessage, interval, Nothing, Nothing, sqlex, False)
            Catch ex As Exception
                result.Finalise(errorMessage, interval, Nothing, ex, Nothing, False)
            Finally
                ' Set in every outcome, so a failed call still carries the messages printed before
                ' the failure.
                result.Information = _Infomessage
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs on success and failure alike, so no cached read from before the call
                ' survives it.
                CacheExpiry.ExpireProcessRelatedCache
                If connection IsNot Nothing Then connection.CloseConn()
                connection.Dispose
            End Try
#End Region
            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
    
    Private _Infomessage As Text.StringBuilder

    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        _Infomessage.AppendLine(e.Message)
    End Sub

#End Region

End Class

Public Class CacheExpiry

#Region "ProcessRelatedCache"

    ''' <summary>
    ''' ProcessRelatedCache
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear
        RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear
        RENNONOR.DataLayer.ClientPrice_PrevYear.CacheItemList.Clear
        RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear
        RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear
        RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear
        RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear
    End Sub

#End Region

End Class

End Namespace
