' Runs a stored procedure that takes one optional integer and returns no rows, then reports the
' outcome in a ProcResult. Execute builds the parameter, opens a Connection with the stored
' credentials, runs the procedure, and collects any server info messages through Proc_InfoMessage
' into _infoMessage, which is reset on each call. Whether the call succeeds or fails, the Finally
' block attaches those messages, clears the cache lists named in CacheExpiry and closes the
' connection.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Helpers.ParameterHelper
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports System.Text
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent


Namespace DAL.Silos.CCHTaxReturnExportLog_NotificationEmailSent

   Public Class API

#Region "Members"

      Private ReadOnly _appDbCredentials As AppDBCredentials
      Private _infoMessage As StringBuilder

      Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
      Friend Property CacheName As String = "CCHTaxReturnExportLog_NotificationEmailSent"

#End Region

      ''' <summary>
      ''' Default property, so api(id) works; it is True only when exactly one entry has the id, so
      ''' zero or duplicate matches both give False.
      ''' </summary>
      Default Public ReadOnly Property CacheExists(id As Long) As Boolean
         Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
         End Get
      End Property

      Public Sub New(appDbCredentials As AppDBCredentials)
         _appDbCredentials = appDbCredentials
      End Sub

      Public Function Execute(Optional ReadyToSendToCCHByUID As Integer? = Nothing) As ProcResult

         Dim Params As New List(Of SqlParameter)
         Dim Request As String = Nothing

         ' Activity time is stamped before any work, so a failed call still counts as activity.
         RENNONOR.LastActivityDateTime = DateTime.Now

         Try
            Params.Add(CreateParameter("ReadyToSendToCCHByUID", SqlDbType.Int, ParameterDirection.Input, ReadyToSendToCCHByUID))
            ' The result exists before the connection is opened, so both Catch blocks and the
            ' Finally block can fill it in.
            Dim result As New ProcResult With {.ProcName = "usp_ProcessCCHTaxReturnExportLog_NotificationEmailSent", .RootName = "CCHTaxReturnExportLog_NotificationEmailSent", .Parameters = Params, .ProcType = ProcType.PROCESS}

            ' The null-conditional call does nothing when no handler is assigned; the outer
            ' Finally hides the hourglass on every path.
            ShowDALHourGlass?.Invoke

            Dim conn As New Connection
            Dim cmd = New SqlCommand
            Dim Start As Long = DateTime.Now.Ticks

            ' A fresh buffer per call keeps messages from earlier runs out of this result.
            _infoMessage = New StringBuilder
            Try
               If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                  ' A failed open is turned into an exception, so it reaches the general Catch and
                  ' is finalised as an error.
                  Throw New Exception(conn.ConnectionError)
               End If

               cmd.Connection = conn.Conn
               cmd.CommandType = CommandType.StoredProcedure
               cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessCCHTaxReturnExportLog_NotificationEmailSent)
               cmd.CommandText = result.ProcName
               cmd.Parameters.AddRange(Params.ToArray)

               ' The handler must be attached before execution to capture messages the procedure
               ' raises; it is detached in Finally.
               AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
               cmd.ExecuteNonQuery()

               ' Returning here still runs the Finally block before control leaves.
               result.Finalise(Request, Start, Nothing, Nothing, Nothing, False)
               Return result

            Catch ex As SqlException
               ' A SqlException is passed in a different argument slot from other exceptions.
               result.Finalise(Request, Start, Nothing, Nothing, ex, False)
            Catch ex As Exception
               result.Finalise(Request, Start, Nothing, ex, Nothing, False)
            Finally
               result.Information = _infoMessage
               If cmd.Connection IsNot Nothing Then
                  RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
               End If
               ' Related caches are cleared after failures as well as successes.
               CacheExpiry.ExpireProcessRelatedCache

               If conn IsNot Nothing Then
                  conn.CloseConn
               End If
               conn.Dispose
            End Try

            ' Reached only after one of the Catch blocks has handled an exception.
            Return result
         Finally
            HideDALHourGlass?.Invoke
         End Try

      End Function

      Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
         _infoMessage.AppendLine(e.Message)
      End Sub

   End Class

   ''' <summary>
   ''' Clears the cache lists of five other silos, so later reads of those silos go back to the
   ''' database.
   ''' </summary>
   Public Class CacheExpiry
      Public Shared Sub ExpireProcessRelatedCache()
         RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear
         RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear
         RENNONOR.DataLayer.EventLog_CCHClientExport.CacheItemList.Clear
         RENNONOR.DataLayer.EventLog_CCHTaxReturnExport.CacheItemList.Clear
         RENNONOR.DataLayer.EventLog_CCHTaxReturnImport.CacheItemList.Clear
      End Sub
   End Class

End Namespace
