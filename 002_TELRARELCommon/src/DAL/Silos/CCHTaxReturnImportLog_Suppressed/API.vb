' Runs the usp_ProcessCCHTaxReturnImportLog_Suppressed procedure with an IsSuppressed flag and a
' TaxReturnImportLogID. It returns a ProcResult that also carries any informational messages the
' server sent on the connection. Execute attaches Proc_InfoMessage to the connection's InfoMessage
' event, and that handler appends each message to _infoMessage. In its Finally, Execute copies the
' builder into the result, detaches the handler and clears the caches of the related log silos.
' Errors are recorded in the result rather than thrown.
Imports System.Collections.Concurrent
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports System.Text
Imports TELRAREL.Common.DAL.Silos.CCHTaxReturnImportLog_Suppressed
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants

Namespace DAL.Silos.CCHTaxReturnImportLog_Suppressed
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        ''' <summary>
        ''' Rebuilt at the start of each Execute, and Proc_InfoMessage appends to whichever builder
        ''' the latest call created.
        ''' </summary>
        Private _infoMessage As StringBuilder


        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "CCHTaxReturnImportLog_Suppressed"


        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Leaving out IsSuppressed sends False, because Nothing is the Boolean default. A
        ''' TaxReturnImportLogID that is left out reaches the parameter helper as Nothing.
        ''' </summary>
        Public Function Execute(Optional IsSuppressed As Boolean = Nothing, Optional TaxReturnImportLogID As Integer? = Nothing) As TELRAREL.Common.DAL.Framework.ProcResult
            Dim sprocParams As New List(Of SqlParameter)
            Dim exceptionMessage As String = Nothing
            TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
            Try
                sprocParams.Add(ParameterHelper.CreateParameter("IsSuppressed", SqlDbType.Bit, ParameterDirection.Input, IsSuppressed))
                sprocParams.Add(ParameterHelper.CreateParameter("TaxReturnImportLogID", SqlDbType.Int, ParameterDirection.Input, TaxReturnImportLogID))
                Dim procResult = New ProcResult With {.ProcName = "usp_ProcessCCHTaxReturnImportLog_Suppressed", .RootName = "CCHTaxReturnImportLog_Suppressed", .Parameters = sprocParams, .ProcType = Constants.Enums.ProcType.PROCESS}
                TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim command As New SqlCommand()
                Dim ticksStart As Long = Date.Now.Ticks
                ' Created before the inner Try, so the Finally can always hand it to the result,
                ' even when opening the connection fails.
                _infoMessage = New StringBuilder
                Try

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    command.Connection = conn.Conn
                    command.CommandType = CommandType.StoredProcedure
                    command.CommandTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessCCHTaxReturnImportLog_Suppressed)
                    command.CommandText = procResult.ProcName
                    command.Parameters.AddRange(sprocParams.ToArray)
                    ' Attached before ExecuteNonQuery, so messages the procedure raises while
                    ' running, such as PRINT output, are captured.
                    AddHandler command.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
                    command.ExecuteNonQuery()
                    procResult.Finalise(exceptionMessage, ticksStart, Nothing, Nothing, Nothing, False)
                Catch sqlEx As SqlException
                    procResult.Finalise(exceptionMessage, ticksStart, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    procResult.Finalise(exceptionMessage, ticksStart, Nothing, ex, Nothing, False)
                Finally
                    ' Set in Finally, so any messages gathered before an error still come back
                    ' with it.
                    procResult.Information = _infoMessage
                    ' If OpenConn failed, Connection was never set, so no handler was attached and
                    ' none needs removing.
                    If command.Connection IsNot Nothing Then
                        RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Clears the related caches even when the procedure failed.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try
                Return procResult
            Finally
                TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
