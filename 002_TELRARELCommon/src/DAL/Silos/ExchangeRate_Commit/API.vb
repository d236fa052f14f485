Imports System.Collections.Concurrent

Namespace DAL.Silos.ExchangeRate_Commit
''' <summary>
'''	Data access layer for the ExchangeRate_Commit data silo
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As Common.DAL.Framework.AppDBCredentials
    Private _infoMessage As System.Text.StringBuilder

#Region "Properties"

    Friend Property CacheItemList As New BlockingCollection(Of Common.DAL.Framework.CacheItem)

    Friend Property CacheName As String = "ExchangeRate_Commit"

    ''' <summary>
    ''' Returns whether exactly one cache item with the given id exists
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Count = 1 means a duplicated id reports False, the same as a missing one.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region "Factory method"
    ''' <summary>
    ''' Creates an instance of ExchangeRate_Commit AccessLayer
    ''' </summary>
    ''' <param name="appDbCredentials">The AppDbCredentials object to be used to connect to the current site's codb database</param>
    ''' <remarks></remarks>
    Public Sub New(appDbCredentials As Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Access methods "

    ''' <summary>
    ''' Executes the usp_ProcessExchangeRate_Commit stored procedure
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks> </remarks>
    Public Function Execute() As Common.DAL.Framework.ProcResult

        Dim result As Common.DAL.Framework.ProcResult
        ' The procedure takes no parameters; the empty list is still attached to the result.
        Dim Parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        Dim ErrMsg As String = Nothing

        Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
        Try

            result = New Common.DAL.Framework.ProcResult With {.ProcName = "usp_ProcessExchangeRate_Commit", .RootName = "ExchangeRate_Commit", .Parameters = Parameters, .ProcType = Constants.Enums.ProcType.PROCESS}

            ' The outer Finally hides the hourglass even if building the result or opening the
            ' connection throws.
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke

            Dim conn As New Framework.Connection
            Dim command As New Microsoft.Data.SqlClient.SqlCommand
            ' Taken before the open, so the recorded duration includes connection time.
            Dim StartTicks As Long = Date.Now.Ticks
            _infoMessage = New System.Text.StringBuilder()
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    ' OpenConn reports failure by return value; throwing routes it into the
                    ' generic catch so the error is recorded in the result.
                    Throw New Exception(conn.ConnectionError)
                End If


                command.Connection = conn.Conn
                command.CommandType = CommandType.StoredProcedure
                command.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Common.DAL.Constants.Enums.SqlCommandTimeout.MEDIUM)
                command.CommandText = result.ProcName
                command.Parameters.AddRange(Parameters.ToArray)

                'Executes the query.
                ' The handler is attached before ExecuteNonQuery so PRINT and low-severity
                ' messages from the procedure are captured. _infoMessage belongs to the instance,
                ' so run one Execute at a time per API object.
                AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                command.ExecuteNonQuery()

                If Not Common.Helpers.RENNONOR.IsWeb Then Common.Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Common.DAL.Constants.Enums.SqlCommandTimeout.MEDIUM)

                result.Finalise(ErrMsg, StartTicks, Nothing, Nothing, Nothing, False)

            Catch sqlEx As Microsoft.Data.SqlClient.SqlException
                ' This catch must stay before the Exception catch, since SqlException derives from
                ' Exception.
                result.Finalise(ErrMsg, StartTicks, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                result.Finalise(ErrMsg, StartTicks, Nothing, ex, Nothing, False)
            Finally
                ' Set in Finally so messages captured before a failure come back with the error.
                result.Information = _infoMessage

                ' Connection is Nothing when the open failed before it was assigned.
                If command.Connection IsNot Nothing Then
                    RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If


                ' Related caches are expired whether the procedure succeeded or failed.
                CacheExpiry.ExpireProcessRelatedCache()

                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try
        Finally
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke
        End Try


        Return result
    End Function

#End Region

#Region "Events"

    Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class
End Namespace
