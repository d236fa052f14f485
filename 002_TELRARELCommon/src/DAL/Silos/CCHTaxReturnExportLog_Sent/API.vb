' Runs a stored procedure that takes an optional log id and warning text, and returns that id as
' written back by the procedure. Execute follows the same pattern as the other process silos: it
' opens a Connection, runs the procedure, captures server info messages into _infoMessage, and
' finalises a ProcResult. The id parameter is input/output, so its value is read back after
' execution. Outside the web context it also records a cache expiry for this procedure. The
' Finally block clears related caches and closes the connection on every path.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports System.Text
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent


Namespace DAL.Silos.CCHTaxReturnExportLog_Sent

   Public Class API

#Region "Members"

      Private ReadOnly _appDbCredentials As AppDBCredentials
      Private _infoMessage As StringBuilder

      Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
      Friend Property CacheName As String = "CCHTaxReturnExportLog_Sent"

#End Region

      Default Public ReadOnly Property CacheExists(id As Long) As Boolean
         Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
         End Get
      End Property

      Public Sub New(appDbCredentials As AppDBCredentials)
         _appDbCredentials = appDbCredentials
      End Sub

      Public Function Execute(Optional TaxReturnExportLogID As Integer? = Nothing, Optional WarningMessage As String = Nothing) As ProcResult

         Dim Params As New List(Of SqlParameter)
         Dim Request As String = Nothing

         RENNONOR.LastActivityDateTime = DateTime.Now

         Try
            ' This parameter is InputOutput because the procedure can write an id back, which is
            ' read once ExecuteNonQuery has finished.
            Params.Add(CreateParameter("TaxReturnExportLogID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnExportLogID))
            Params.Add(CreateParameter("WarningMessage", SqlDbType.VarChar, ParameterDirection.Input, WarningMessage))
            Dim result As New ProcResult With {.ProcName = "usp_ProcessCCHTaxReturnExportLog_Sent", .RootName = "CCHTaxReturnExportLog_Sent", .Parameters = Params, .ProcType = ProcType.PROCESS}

            ' The outer Finally always hides the hourglass, even after an error.
            ShowDALHourGlass?.Invoke

            Dim conn As New Connection
            Dim cmd = New SqlCommand
            Dim Start As Long = DateTime.Now.Ticks

            _infoMessage = New StringBuilder
            Try
               If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                  Throw New Exception(conn.ConnectionError)
               End If

               cmd.Connection = conn.Conn
               cmd.CommandType = CommandType.StoredProcedure
               ' Each procedure has its own timeout, which is looked up rather than left at the
               ' command default.
               cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessCCHTaxReturnExportLog_Sent)
               cmd.CommandText = result.ProcName
               cmd.Parameters.AddRange(Params.ToArray)

               AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
               cmd.ExecuteNonQuery()

               ' The lookup uses the @-prefixed name. A database null becomes Nothing; for
               ' example, if the procedure writes 42, ReturnValue is 42.
               If cmd.Parameters("@TaxReturnExportLogID").Value Is DBNull.Value Then
                  result.ReturnValue = Nothing
               Else
                  result.ReturnValue = DirectCast(cmd.Parameters("@TaxReturnExportLogID").Value, Integer?)
               End If

               ' This runs only when IsWeb is False and only on success, because an exception in
               ' the statements above skips it.
               If Not IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_ProcessCCHTaxReturnExportLog_Sent)

               result.Finalise(Request, Start, Nothing, Nothing, Nothing, False)
               Return result

            Catch ex As SqlException
               ' A SqlException goes in a separate argument slot from general exceptions.
               result.Finalise(Request, Start, Nothing, Nothing, ex, False)
            Catch ex As Exception
               result.Finalise(Request, Start, Nothing, ex, Nothing, False)
            Finally
               ' Info messages are attached to the result on every path, including failures.
               result.Information = _infoMessage
               If cmd.Connection IsNot Nothing Then
                  RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
               End If
               ' Cache clearing runs whether or not the procedure succeeded.
               CacheExpiry.ExpireProcessRelatedCache

               If conn IsNot Nothing Then
                  conn.CloseConn
               End If
               conn.Dispose
            End Try

            ' Reached only after an exception has been caught and finalised.
            Return result
         Finally
            HideDALHourGlass?.Invoke
         End Try

      End Function

      ''' <summary>
      ''' Each server message is appended on its own line to the buffer for the current call.
      ''' </summary>
      Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
         _infoMessage.AppendLine(e.Message)
      End Sub

   End Class


End Namespace
