' Saves and deletes tax return type caption records through stored procedures, using database
' credentials supplied at construction. Save and Delete follow the same path: they stamp the
' activity time, build SqlParameters, wrap them in a ProcResult, show the hourglass callback, open
' a Connection, and run the procedure with a timeout looked up per procedure. Database-step
' failures are not rethrown; they are recorded through Finalise, and the ProcResult is returned
' either way. Related cache is expired and the connection closed after every attempt, and the
' hourglass is hidden last. The cache item list is only read, by CacheExists.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturnTypeCaption
Public Class API

  ''' <summary>
  ''' Set once in the constructor and read by every OpenConn call.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials


  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxReturnTypeCaption"

  ''' <summary>
  ''' True only when exactly one cached item carries this id, so zero matches or a duplicate both
  ''' give False; the query scans the whole collection each time.
  ''' </summary>
  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub


  Public Function Save(Caption As String, CaptionID As Integer?, TaxReturnTypeCaptionID As Integer?, TaxReturnTypeID As Integer?, CCHExportQuestionInfoStatusID As Integer?, CCHImportQuestionInfoStatusID As Integer?, CopyQuestionInfoStatusID As Integer?, InternalNotes As String) As ProcResult
    Dim Params As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
    Dim objProcResult As ProcResult
    Dim RecordDescForEventLog As String = Nothing
    ' Stamped before any work, so a call that later fails still counts as activity.
    RENNONOR.LastActivityDateTime = Date.Now
    Try

      Params.Add(DAL.Helpers.ParameterHelper.CreateParameter("Caption", SqlDbType.VarChar, ParameterDirection.Input, Caption))
      Params.Add(DAL.Helpers.ParameterHelper.CreateParameter("CaptionID", SqlDbType.Int, ParameterDirection.Input, CaptionID))
      ' InputOutput so the procedure can hand back the record id, which is read after execution.
      Params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnTypeCaptionID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnTypeCaptionID))
      Params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnTypeID", SqlDbType.Int, ParameterDirection.Input, TaxReturnTypeID))
      Params.Add(DAL.Helpers.ParameterHelper.CreateParameter("CCHExportQuestionInfoStatusID", SqlDbType.Int, ParameterDirection.Input, CCHExportQuestionInfoStatusID))
      Params.Add(DAL.Helpers.ParameterHelper.CreateParameter("CCHImportQuestionInfoStatusID", SqlDbType.Int, ParameterDirection.Input, CCHImportQuestionInfoStatusID))
      Params.Add(DAL.Helpers.ParameterHelper.CreateParameter("CopyQuestionInfoStatusID", SqlDbType.Int, ParameterDirection.Input, CopyQuestionInfoStatusID))
      Params.Add(DAL.Helpers.ParameterHelper.CreateParameter("InternalNotes", SqlDbType.VarChar, ParameterDirection.Input, InternalNotes))

      objProcResult = New ProcResult With {
        .ProcName = "usp_SaveTaxReturnTypeCaption",
        .RootName = "TaxReturnTypeCaption",
        .Parameters = Params,
        .ProcType = Enums.ProcType.SAVE
      }

      RENNONOR.ShowDALHourGlass?.Invoke()

      Dim Connection As New Connection
      ' Captured before the connection opens, so the timing given to Finalise includes connection
      ' time.
      Dim startTicksCondition = DateTime.Now.Ticks
      Try

        ' OpenConn reports failure by return value; turning it into an exception sends it to the
        ' general catch so Finalise records the connection error.
        If Not (Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then
          Throw New Exception(Connection.ConnectionError)
        End If

        Dim cmd As New SqlClient.SqlCommand
        cmd.Connection = Connection.Conn
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturnTypeCaption)
        cmd.CommandText = objProcResult.ProcName
        cmd.Parameters.AddRange(Params.ToArray)

        cmd.ExecuteNonQuery()
        ' A DBNull output counts as a failure and goes to the general catch, leaving ReturnValue
        ' unset.
        If cmd.Parameters("@TaxReturnTypeCaptionID").Value Is DBNull.Value Then
          Throw New Exception("No value was returned for TaxReturnTypeCaptionID")
        Else
          objProcResult.ReturnValue = cmd.Parameters("@TaxReturnTypeCaptionID").Value
        End If

        ' Web-cache expiry for this procedure is recorded only when not running as web.
        If Not (RENNONOR.IsWeb) Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturnTypeCaption)

        objProcResult.Finalise(RecordDescForEventLog, startTicksCondition)

      Catch ex As SqlClient.SqlException
        ' SQL errors are caught first and passed in a different argument position from other
        ' exceptions, so Finalise can tell the two kinds apart.
        objProcResult.Finalise(RecordDescForEventLog, startTicksCondition, Nothing, Nothing, ex, False)

      Catch ex As Exception
        objProcResult.Finalise(RecordDescForEventLog, startTicksCondition, Nothing, ex, Nothing, False)

      Finally
        ' Runs after success and failure alike, so related cache is expired even when the save did
        ' not happen.
        CacheExpiry.ExpireSaveRelatedCache()
        Connection?.CloseConn()
        Connection.Dispose()
      End Try

      ' Returned whether or not the procedure succeeded; callers must inspect the ProcResult
      ' rather than rely on an exception.
      Return objProcResult

    Finally
      ' Runs even if parameter building throws before the hourglass was shown.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function


  ''' <summary>
  ''' Same flow as Save, but the id is input-only, no value is read back, and delete-related cache
  ''' is expired instead.
  ''' </summary>
  Public Function Delete(TaxReturnTypeCaptionID As Integer?) As ProcResult
    Dim Params As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
    Dim objProcResult As ProcResult
    Dim RecordDescForEventLog As String = Nothing
    RENNONOR.LastActivityDateTime = Date.Now
    Try

      Params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnTypeCaptionID", SqlDbType.Int, ParameterDirection.Input, TaxReturnTypeCaptionID))

      objProcResult = New ProcResult With {
        .ProcName = "usp_DeleteTaxReturnTypeCaption",
        .RootName = "TaxReturnTypeCaption",
        .Parameters = Params,
        .ProcType = Enums.ProcType.DELETE
      }

      RENNONOR.ShowDALHourGlass?.Invoke()

      Dim Connection As New Connection
      Dim startTicksCondition = DateTime.Now.Ticks
      Try

        If Not (Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then
          Throw New Exception(Connection.ConnectionError)
        End If

        Dim cmd As New SqlClient.SqlCommand
        cmd.Connection = Connection.Conn
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteTaxReturnTypeCaption)
        cmd.CommandText = objProcResult.ProcName
        cmd.Parameters.AddRange(Params.ToArray)

        ' No output parameter is checked, so ReturnValue is never set by a delete.
        cmd.ExecuteNonQuery()

        If Not (RENNONOR.IsWeb) Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteTaxReturnTypeCaption)

        objProcResult.Finalise(RecordDescForEventLog, startTicksCondition)

      Catch ex As SqlClient.SqlException
        objProcResult.Finalise(RecordDescForEventLog, startTicksCondition, Nothing, Nothing, ex, False)

      Catch ex As Exception
        objProcResult.Finalise(RecordDescForEventLog, startTicksCondition, Nothing, ex, Nothing, False)

      Finally
        ' Expires delete-related cache even when the delete failed.
        CacheExpiry.ExpireDeleteRelatedCache()
        Connection?.CloseConn()
        Connection.Dispose()
      End Try

      Return objProcResult

    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function


End Class
End Namespace
