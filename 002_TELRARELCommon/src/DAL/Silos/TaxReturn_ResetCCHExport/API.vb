' Runs the process stored procedure named in ProcResult and returns the outcome as a ProcResult,
' so database and connection errors reach the caller as data rather than exceptions. Execute
' builds one parameter and opens a connection from the credentials given to the constructor.
' Server info messages are collected through Proc_InfoMessage into a builder field.
' Process-related cache is expired after every run. The cache list and CacheExists sit alongside
' Execute, but Execute does not use them.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports System.Linq
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_ResetCCHExport
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As Text.StringBuilder
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_ResetCCHExport"
    ''' <summary>
    ''' True only when exactly one item has this ID, so two items with ID 5 give False, the same as
    ''' none.
    ''' </summary>
    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional ByVal TaxReturnID As Integer? = Nothing) As ProcResult
        Dim SQLParameters = New List(Of SqlParameter)
        ' Stays Nothing because no cache key is built for a process call; Finalise receives it as
        ' is.
        Dim CurrentCacheItemKey As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now
        ' The outer Finally hides the hourglass even if building the parameter throws before the
        ' inner Try.
        Try
            ' An omitted TaxReturnID is handed to ParameterHelper as Nothing.
            SQLParameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))

            Dim oProcResult As New ProcResult() With {
            .ProcName = "usp_ProcessTaxReturn_ResetCCHExport",
            .RootName = "TaxReturn_ResetCCHExport",
            .Parameters = SQLParameters,
.ProcType = ProcType.PROCESS
            }
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim oConn = New Framework.Connection
            Dim oCMD As New SqlCommand
            Dim StartTicks = DateTime.Now.Ticks
            'Info messages captured from the procedure:
            _infoMessage = New Text.StringBuilder
            Try
                ' A failed open is thrown here so the general Catch records ConnectionError in the
                ' result.
                If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(oConn.ConnectionError)
                End If

                With oCMD
                    .Connection = oConn.Conn
                    .CommandType = CommandType.StoredProcedure
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(CacheDuration.TaxReturn_ResetCCHExport)
                    .CommandText = oProcResult.ProcName
                    .Parameters.AddRange(SQLParameters.ToArray)
                    ' Attached before ExecuteNonQuery so messages raised while the procedure runs
                    ' are captured, and removed in Finally.
                    AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage
                    .ExecuteNonQuery()
                    ' The expiry is saved only outside the web host.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(CacheDuration.TaxReturn_ResetCCHExport)
                End With

                oProcResult.Finalise(CurrentCacheItemKey, StartTicks)
            Catch sqlex As SqlException
                oProcResult.Finalise(CurrentCacheItemKey, StartTicks, Nothing, Nothing, sqlex)
            Catch ex As Exception
                oProcResult.Finalise(CurrentCacheItemKey, StartTicks, Nothing, ex)
            Finally
                ' Set on success and on failure, so callers see any messages the procedure raised
                ' before an error.
                oProcResult.Information = _infoMessage
                If oCMD.Connection IsNot Nothing Then
                    RemoveHandler oCMD.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs whatever the outcome, so process-related cache is expired even after a
                ' failed call.
                CacheExpiry.ExpireProcessRelatedCache()
                If oConn IsNot Nothing Then oConn.CloseConn()
                oConn.Dispose()
            End Try
            Return oProcResult
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Appends each message on its own line to the builder that the current Execute created.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
