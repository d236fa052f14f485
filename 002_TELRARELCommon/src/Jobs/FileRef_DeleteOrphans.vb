Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs.Models
Imports TELRAREL.Common.Structures

Namespace Jobs

    ''' <summary>
    ''' Deletes the stored files that nothing refers to any more (usp_GetFileRef_OrphanList): first
    ''' the file in blob storage, then its FileRef record (usp_DeleteFileRef). A file that cannot
    ''' be deleted is reported as an error and the job goes on with the next.
    ''' </summary>
    Public Class FileRef_DeleteOrphans
        Inherits BaseJob

        ''' <summary>
        ''' All run state, including the schedule row and the event log, comes from the JobExecution
        ''' passed to BaseJob.
        ''' </summary>
        Sub New(jobExecution As JobExecution)
            MyBase.New(jobExecution)
        End Sub

        Public Overrides Function Execute() As JobExecutionResult
            ' The orphan list is read once at the start. Files orphaned while the loop runs are
            ' left for a later run.
            Dim orphans As CacheItem = _toAppDbService.FileRef_OrphanList.Get()
            If Not orphans.Success Then
                ' If the list cannot be read, nothing is deleted and the job ends with a critical
                ' error built from the CacheItem.
                Return JobCriticalErrorResult(orphans)
            End If
            AddInfo($"{orphans.RowCount} orphaned File Ref record(s) found")

            ' One helper instance serves every row of the loop.
            Dim blobStorageHelper As New BlobStorageHelper(Enums.RemoteServer.BlobStorage)
            Dim deletedCount As Integer = 0
            For Each row As DataRow In orphans.Data.Rows
                ' The ID is read as nullable, so a row with a NULL FileRefID still reaches
                ' DeleteFileRef with a NULL parameter.
                Dim fileRefID As Integer? = row.Field(Of Integer?)(FileRef.Fields.FILEREFID)
                Dim fileStorageName As String = row.Field(Of String)(FileRef.Fields.FILESTORAGENAME)

                ' A row with no storage name skips the blob step, but its FileRef record is still
                ' deleted.
                If Not String.IsNullOrEmpty(fileStorageName) Then
                    Dim deleteResult As JobHelperResult = blobStorageHelper.DeleteFile(fileStorageName, True)
                    If deleteResult.IsCriticalError Then
                        ' When the blob cannot be deleted, its FileRef record is kept. The failure
                        ' is logged as an error, and the job carries on rather than aborting.
                        AddError(deleteResult.CriticalErrorMessage)
                        Continue For
                    End If
                End If

                ' The record is deleted only after its blob is gone, so a record is never removed
                ' while its file remains in storage.
                Dim procResult As ProcResult = DeleteFileRef(fileRefID)
                If Not procResult.Success Then
                    AddError(procResult.ExtendedErrorMessage)
                    Continue For
                End If
                ' The count covers only rows whose record was deleted. For example, 10 orphans
                ' with 2 blob failures and 1 database failure give "7 orphaned File(s) deleted".
                deletedCount += 1
            Next

            AddSummary($"{deletedCount} orphaned File(s) deleted")
            Return JobCompletionResult
        End Function

        ''' <summary>
        ''' This opens a connection of its own from the application database credentials. It reports
        ''' the outcome through ProcResult.Finalise rather than by throwing.
        ''' </summary>
        Private Function DeleteFileRef(fileRefID As Integer?) As ProcResult
            Dim params As New List(Of SqlParameter) From {ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, fileRefID)}
            Dim result As New ProcResult With {.ProcName = "usp_DeleteFileRef", .RootName = "FileRef", .Parameters = params, .ProcType = Enums.ProcType.DELETE}
            Dim credentials = _toAppDbService.DBConnection.AppDbCredentials
            Dim conn As New Connection
            Dim qstart As Long = Date.Now.Ticks
            Try
                ' A failed open is turned into an exception, so the general Catch below records
                ' the connection error through Finalise.
                If Not conn.OpenConn(credentials.Server, credentials.Database, credentials.UserName, credentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                Dim cmd As New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandText = result.ProcName,
                                                .CommandTimeout = _toAppDbService.GetQueryTimeout(Enums.DBProcData.usp_DeleteFileRef)}
                cmd.Parameters.AddRange(params.ToArray)
                cmd.ExecuteNonQuery()
                result.Finalise(Nothing, qstart)
            Catch ex As SqlException
                result.Finalise(Nothing, qstart, , , ex)
            Catch ex As Exception
                result.Finalise(Nothing, qstart, , ex)
            Finally
                ' Disposing in Finally releases the connection on success, on failure and on a
                ' failed open.
                conn.Dispose()
            End Try
            Return result
        End Function

    End Class

End Namespace
