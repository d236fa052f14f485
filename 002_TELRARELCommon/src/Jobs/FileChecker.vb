' Checks file reference records in the database against the blobs on the blob-storage remote
' server. It reports stored files that have no record and records that have no stored file.
' Execute reads the server's name and auto-delete flag, then calls PopulateOrphanFiles. That call
' fills both lists, the highest reference ID and the storage helper, which Execute then uses.
' Orphans newer than that ID are dropped. The remaining orphans are deleted or only listed, and
' each missing record is looked up for its details.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Jobs.Models
Imports TELRAREL.Common.Models
Imports TELRAREL.Common.Structures
Imports Microsoft.Data.SqlClient

Namespace Jobs

    Public Class FileChecker
        Inherits BaseJob

        Private _blobStorageHelper As BlobStorageHelper
        Private _orphanFiles As List(Of String)
        Private _missingFileList As List(Of String)
        Private _maxFileRefID As Integer?

        Sub New(jobExecution As JobExecution)
            MyBase.New(jobExecution)
        End Sub

        Public Overrides Function Execute() As JobExecutionResult
            Dim remoteServerCache As CacheItem = _toAppDbService.RemoteServer.Get(Constants.Enums.RemoteServer.BlobStorage, Nothing)
            If Not remoteServerCache.Success Then
                Return JobCriticalErrorResult(remoteServerCache)
            End If
            ' A successful lookup that returns zero or several rows is also fatal, because the
            ' flag and name below are read from the first row.
            If Not remoteServerCache.IsSingleRow Then
                Return JobCriticalErrorResult("The Remote Server record could not be found")
            End If
            Dim isAutoDelete As Boolean = remoteServerCache.Data.Rows(0).Field(Of Boolean)(RemoteServer.Fields.ISAUTODELETE)
            Dim serverName As String = remoteServerCache.Data.Rows(0).Field(Of String)(RemoteServer.Fields.SERVERNAME)

            Dim blobStorageHelperResult As JobHelperResult = PopulateOrphanFiles(_toAppDbService, Constants.Enums.RemoteServer.BlobStorage, serverName)
            If blobStorageHelperResult.IsCriticalError Then
                Return JobCriticalErrorResult(blobStorageHelperResult)
            End If

            ' Removals go to a copy, because removing from the list being enumerated would throw.
            ' Names that are not integers always stay. Example: with a highest ID of 500, a blob
            ' named 501 is dropped and one named 499 is kept.
            Dim tempOrphanFiles = _orphanFiles.ToList

            'As we compare Orphans to FileRef, we do not want files whose FileRef are greater than the MaxFileRefID as they may be inserted while the job is running
            For Each fileName In _orphanFiles
                Dim fileRefID As Integer
                If Integer.TryParse(fileName, fileRefID) Then
                    If fileRefID > _maxFileRefID Then
                        tempOrphanFiles.Remove(fileName)
                    End If
                End If
            Next
            If tempOrphanFiles.Count > 0 Then
                AddWarning($"{tempOrphanFiles.Count} orphaned File(s) with missing File Ref record found")
                AddInfo($"IsAutoDelete = {If(isAutoDelete, "On", "Off")}")
            End If
            For Each orphanFile In tempOrphanFiles
                ' A failed delete adds a non-critical error and the loop moves on, so the job ends
                ' as completed with errors rather than aborting.
                If isAutoDelete Then
                    Dim deleteResult As JobHelperResult = _blobStorageHelper.DeleteFile(orphanFile, Nothing)
                    If Not deleteResult.IsCriticalError Then
                        AddInfo($"Deleted orphaned File '{orphanFile}'")
                    Else
                        AddError($"Failed to delete File '{orphanFile}': {deleteResult.CriticalErrorMessage}")
                    End If
                Else
                    AddInfo($"Identified orphaned File '{orphanFile}'")
                End If
            Next
            If _missingFileList.Count > 0 Then
                AddWarning($"{_missingFileList.Count} File Ref record(s) with missing File found")
            End If
            For Each missingFile In _missingFileList
                ' Each entry is the text read from the procedure's second column, converted to an
                ' integer ID. A failed lookup aborts the whole job.
                Dim fileRefCache As CacheItem = DataLayer.FileRef.Get(CInt(missingFile), Nothing)
                If Not fileRefCache.Success Then
                    Return JobCriticalErrorResult(fileRefCache)
                End If
                Dim fileRefID As Integer? = fileRefCache.Data.Rows(0).Field(Of Integer?)(FileRef.Fields.FILEREFID)
                Dim fileName As String = fileRefCache.Data.Rows(0).Field(Of String)(FileRef.Fields.FILENAME)
                Dim fileExtension As String = fileRefCache.Data.Rows(0).Field(Of String)(FileRef.Fields.FILEEXTENSION)
                Dim fileNameFull As String = fileRefCache.Data.Rows(0).Field(Of String)(FileRef.Fields.FILESUBTYPEADMINNAME)
                AddInfo($"Missing File: {fileNameFull} - {fileName}{fileExtension} - FileRefID: {fileRefID}")
            Next

            Return JobCompletionResult
        End Function

        Private Function PopulateOrphanFiles(toAppDBService As AppDBService, remoteServerID As Integer, serverName As String) As JobHelperResult
            Dim fileRefList As List(Of String) = New List(Of String)

            Dim errorMessage As String = $"An error occurred while getting File Ref records"
            Try
                Dim cmd As SqlCommand = toAppDBService.DBConnection.Conn.CreateCommand
                cmd.CommandTimeout = 3600
                cmd.CommandText = "EXEC usp_GetFileRef_FileStorageList"
                Using cmd
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            ' Only column index 1 of each row is kept, read as a string, so these
                            ' values can be compared directly with blob names.
                            fileRefList.Add(reader.GetString(1))
                        End While
                    End Using
                End Using
            Catch ex As SqlException
                Return New JobHelperResult(ex, errorMessage, Nothing)
            Catch ex As Exception
                Return New JobHelperResult(ex, errorMessage, Nothing)
            End Try
            ' The last row is taken as the highest reference ID, so the procedure must return its
            ' largest ID last.
            _maxFileRefID = Convert.ToInt32(fileRefList.Last)

            _blobStorageHelper = New BlobStorageHelper(remoteServerID, Nothing)
            Dim blobCheckResult = _blobStorageHelper.GetBlobList(Nothing)
            ' The helper is kept in a field because Execute reuses it to delete orphans.
            If blobCheckResult.Item1.IsCriticalError Then
                Return blobCheckResult.Item1
            End If

            Dim fileStorageList As List(Of String) = blobCheckResult.Item2

            AddInfo($"{fileRefList.Count} File Ref record(s) found in the database")
            AddInfo($"{fileStorageList.Count} File(s) found on the Storage Server: '{serverName}'")

            ' Except is a case-sensitive set difference that also drops duplicates. Example:
            ' records 1, 2, 3 and blobs 2, 3, 4 give orphan 4 and missing 1.
            _orphanFiles = fileStorageList.Except(fileRefList).ToList
            _missingFileList = fileRefList.Except(fileStorageList).ToList

            Return New JobHelperResult(Nothing, Nothing, False, Nothing, Nothing)
        End Function

    End Class

End Namespace
