' Runs a stored procedure that records a failure against an import log entry, passing an error
' message and a log ID, and returns a ProcResult describing the outcome. Execute opens its own
' connection, attaches Proc_InfoMessage so server messages collect in _infoMessage, and executes
' without reading rows. Errors are not rethrown; they are passed to ProcResult.Finalise. On
' success or failure, the messages are attached, CacheExpiry clears two related silo caches, and
' the connection is closed.
Imports TELRAREL.Common.Helpers.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports System.Text
Imports System.Data
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers.Constants

Namespace DAL.Silos.CCHTaxReturnImportLog_Failure

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced at the start of each Execute and filled by Proc_InfoMessage; it is per instance,
    ''' not per call.
    ''' </summary>
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "CCHTaxReturnImportLog_Failure"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' True only when exactly one cached item has this ID; no match or duplicates give False.
        Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Both parameters are always added, with the argument passed as the value even when it is
    ''' Nothing.
    ''' </summary>
    Public Function Execute(Optional ByVal ErrorMessage As String = Nothing, Optional ByVal TaxReturnImportLogID As Integer? = Nothing) As ProcResult

      Dim ProcParams As New List(Of SqlParameter)
      Dim ProcResult As ProcResult
      Dim CacheKey As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        ProcParams.Add(ParameterHelper.CreateParameter("ErrorMessage", SqlDbType.VarChar, ParameterDirection.Input, ErrorMessage))
        ProcParams.Add(ParameterHelper.CreateParameter("TaxReturnImportLogID", SqlDbType.Int, ParameterDirection.Input, TaxReturnImportLogID))

        ProcResult = New ProcResult With {.ProcName = "usp_ProcessCCHTaxReturnImportLog_Failure",
                                        .RootName = "CCHTaxReturnImportLog_Failure",
                                        .Parameters = ProcParams,
                                        .ProcType = Enums.ProcType.PROCESS}

        ' The outer Finally hides the hourglass even if building the parameters or ProcResult
        ' throws.
        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim connection As New Connection
        Dim comm As New SqlCommand
        ' Timing starts before connecting, so the elapsed time given to Finalise includes opening
        ' the connection.
        Dim procExecStart As Long = DateTime.Now.Ticks

        _infoMessage = New StringBuilder
        Try
          ' OpenConn signals failure by returning False; throwing sends its ConnectionError text
          ' through the generic catch into Finalise.
          If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(connection.ConnectionError)
          End If

          comm.Connection = connection.Conn
          comm.CommandType = CommandType.StoredProcedure
          comm.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.ObjectID.ProcObject_CCHTaxReturnImportLog_Failure)
          comm.CommandText = ProcResult.ProcName
          comm.Parameters.AddRange(ProcParams.ToArray)

          ' Attached before execution so messages raised while the procedure runs are captured.
          AddHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage

          comm.ExecuteNonQuery()

          ' CacheKey stays Nothing because the result of this process call is not cached.
          ProcResult.Finalise(CacheKey, procExecStart)
        Catch sqlex As SqlException
          ' SqlException must be caught before Exception, which would otherwise take it.
          ProcResult.Finalise(CacheKey, procExecStart, Nothing, Nothing, sqlex)
        Catch ex As Exception
          ProcResult.Finalise(CacheKey, procExecStart, Nothing, ex)
        Finally
          ' Set in Finally so server messages are kept even when the call failed.
          ProcResult.Information = _infoMessage
          ' comm.Connection is still Nothing when OpenConn failed, so the guard avoids removing a
          ' handler from a null connection.
          If Not comm.Connection Is Nothing Then
            RemoveHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          ' Runs whether or not the procedure succeeded, so later reads of the related silos go
          ' back to the database.
          CacheExpiry.ExpireProcessRelatedCache()
          If Not connection Is Nothing Then
            connection.CloseConn()
          End If
          connection.Dispose()
        End Try
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

      Return ProcResult

    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)

      _infoMessage.AppendLine(e.Message)

    End Sub

  End Class

End Namespace
