' Saves one imported tax-return field value through the usp_SaveCCHTaxReturnImport stored
' procedure and returns a ProcResult that carries the row's TaxReturnImportID. Save builds the
' parameter list, opens a connection with the credentials given at construction, runs the
' procedure and reads the InputOutput ID back. Failures are recorded through ProcResult.Finalise
' instead of being thrown. The save-related cache expiry and the hourglass hide run whether or not
' the call succeeded.
Imports System.Collections.Concurrent
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Silos.CCHTaxReturnImport
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.CCHTaxReturnImport
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Cache entries for this silo, read by CacheExists; BlockingCollection is thread-safe, so
        ''' it can be filled and read from more than one thread.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "CCHTaxReturnImport"


        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one entry has the id, so no match and a duplicate both
                ' give False.
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' TaxReturnImportID goes in and comes back out, and the value the procedure returns is put
        ''' in ReturnValue. Errors are caught and stored in the result, so callers must check the
        ''' result because no exception reaches them.
        ''' </summary>
        Public Function Save(EntityID As Integer?, ItemNo As Integer?, TaxReturnImportID As Integer?, Value As String, TaxReturnImportLogID As Integer?, FieldName As String, WorksheetName As String, WorksheetSectionName As String, GridName As String, RowNo As Integer?, WorksheetSubSectionName As String, PageNo As Integer?) As TELRAREL.Common.DAL.Framework.ProcResult
            Dim sprocParams As New List(Of SqlParameter)
            Dim exceptionMessage As String = Nothing
            ' Set before any work, so the activity time updates even when the call fails.
            TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
            Try
                sprocParams.Add(ParameterHelper.CreateParameter("EntityID", SqlDbType.Int, ParameterDirection.Input, EntityID))
                sprocParams.Add(ParameterHelper.CreateParameter("ItemNo", SqlDbType.Int, ParameterDirection.Input, ItemNo))
                sprocParams.Add(ParameterHelper.CreateParameter("TaxReturnImportID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnImportID))
                sprocParams.Add(ParameterHelper.CreateParameter("Value", SqlDbType.VarChar, ParameterDirection.Input, Value))
                sprocParams.Add(ParameterHelper.CreateParameter("TaxReturnImportLogID", SqlDbType.Int, ParameterDirection.Input, TaxReturnImportLogID))
                sprocParams.Add(ParameterHelper.CreateParameter("FieldName", SqlDbType.VarChar, ParameterDirection.Input, FieldName))
                sprocParams.Add(ParameterHelper.CreateParameter("WorksheetName", SqlDbType.VarChar, ParameterDirection.Input, WorksheetName))
                sprocParams.Add(ParameterHelper.CreateParameter("WorksheetSectionName", SqlDbType.VarChar, ParameterDirection.Input, WorksheetSectionName))
                sprocParams.Add(ParameterHelper.CreateParameter("GridName", SqlDbType.VarChar, ParameterDirection.Input, GridName))
                sprocParams.Add(ParameterHelper.CreateParameter("RowNo", SqlDbType.Int, ParameterDirection.Input, RowNo))
                sprocParams.Add(ParameterHelper.CreateParameter("WorksheetSubSectionName", SqlDbType.VarChar, ParameterDirection.Input, WorksheetSubSectionName))
                sprocParams.Add(ParameterHelper.CreateParameter("PageNo", SqlDbType.Int, ParameterDirection.Input, PageNo))
                Dim procResult = New ProcResult With {.ProcName = "usp_SaveCCHTaxReturnImport", .RootName = "CCHTaxReturnImport", .Parameters = sprocParams, .ProcType = Constants.Enums.ProcType.SAVE}
                ' The null-conditional Invoke skips the hourglass when no handler is set, and the
                ' outer Finally hides it on every exit.
                TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim command As SqlCommand
                ' Taken before the connection opens, so the elapsed time given to Finalise
                ' includes opening it.
                Dim ticksStart As Long = Date.Now.Ticks
                Try

                    ' A failed open becomes an exception, so it takes the same Catch path as a
                    ' failed execute.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    command = New SqlCommand With
                        {.Connection = conn.Conn,
                         .CommandType = CommandType.StoredProcedure,
                         .CommandTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveCCHTaxReturnImport),
                         .CommandText = procResult.ProcName}
                    command.Parameters.AddRange(sprocParams.ToArray)
                    command.ExecuteNonQuery()
                    ' The output is looked up by the name "@TaxReturnImportID", so that name must
                    ' match the parameter name built by CreateParameter. A DBNull output throws
                    ' here and goes to the general Catch, and ReturnValue is never assigned.
                    If command.Parameters("@TaxReturnImportID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnImportID")

                    procResult.ReturnValue = DirectCast(command.Parameters("@TaxReturnImportID").Value, Integer?)
                    procResult.Finalise(exceptionMessage, ticksStart, Nothing, Nothing, Nothing, False)
                Catch sqlEx As SqlException
                    ' SqlException is caught first and goes into its own slot of Finalise, which
                    ' keeps SQL errors apart from other exceptions.
                    procResult.Finalise(exceptionMessage, ticksStart, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    procResult.Finalise(exceptionMessage, ticksStart, Nothing, ex, Nothing, False)
                Finally
                    ' Runs after success or failure, but for this silo the expiry does nothing.
                    CacheExpiry.ExpireSaveRelatedCache()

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

    End Class

End Namespace
