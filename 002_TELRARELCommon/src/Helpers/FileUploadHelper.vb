Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Structures

Namespace Helpers
    ''' <summary>
    ''' The outcome of an upload: the new FileRef record's ID when it succeeded.
    ''' </summary>
    Public Class FileUploadHelperResult
        Inherits JobHelperResult

        ''' <summary>
        ''' Stays Nothing on the failure form, since only the success constructor sets it.
        ''' </summary>
        Public ReadOnly Property FileRefID As Integer?
        ''' <summary>
        ''' The stored file's name with its extension.
        ''' </summary>
        Public ReadOnly Property FileName As String

        ''' <summary>
        ''' The success form calls the base constructor with no message. UploadFile passes
        ''' documentName &amp; extension here, so "Report" and ".pdf" give "Report.pdf".
        ''' </summary>
        Public Sub New(fileRefID As Integer?, Optional fileName As String = Nothing)
            MyBase.New()
            Me.FileRefID = fileRefID
            Me.FileName = fileName
        End Sub

        ''' <summary>
        ''' The failure form leaves FileRefID and FileName as Nothing.
        ''' </summary>
        Public Sub New(criticalErrorMessage As String)
            MyBase.New(criticalErrorMessage)
        End Sub
    End Class

    ''' <summary>
    ''' Stores a file: a FileRef record (usp_SaveFileRef) describes it and the content goes to blob
    ''' storage under the record's ID, where FileRef readers and the file checker look for it.
    ''' </summary>
    Public Module FileUploadHelper

        ''' <summary>
        ''' The record is saved before the upload because the blob's name is the ID that the save
        ''' returns. If reading the file fails, nothing reaches the database or storage.
        ''' </summary>
        Public Function UploadFile(filePathName As String, ApplicationTypeID As Integer?, documentName As String, extension As String, clientID As Integer?, Optional folderID As Integer? = Nothing) As FileUploadHelperResult
            Dim content As Byte()
            Try
                content = IO.File.ReadAllBytes(filePathName)
            Catch ex As Exception
                Return New FileUploadHelperResult($"An error occurred while reading '{filePathName}': {ex.Message}")
            End Try

            ' The size is the byte count read, so a 2,048-byte file saves FileSize 2048. A failed
            ' save returns its extended message before any upload is tried.
            Dim saveResult As ProcResult = SaveFileRef(documentName, extension, ApplicationTypeID, clientID, folderID, content.Length)
            If Not saveResult.Success Then Return New FileUploadHelperResult(saveResult.ExtendedErrorMessage)
            ' SaveFileRef sets ReturnValue only after checking that @FileRefID came back non-null,
            ' so a successful result carries an ID here.
            Dim fileRefID As Integer? = saveResult.ReturnValue

            ' The ID becomes the blob name, so ID 1234 is stored as "1234" under the Output blob
            ' type.
            Dim uploadResult = New BlobStorageHelper(BlobStorageHelper.FileRefBlobType_enum.Output).UploadFile(fileRefID.ToString, content)
            ' Only a critical error from the upload counts as failure here; any other outcome is
            ' treated as success.
            If uploadResult.IsCriticalError Then
                ' The record of a file that never reached storage is taken back.
                DeleteFileRef(fileRefID)
                Return New FileUploadHelperResult(uploadResult.CriticalErrorMessage)
            End If
            ' The name is a plain concatenation, so extension must carry its own dot, as
            ' Path.GetExtension gives it.
            Return New FileUploadHelperResult(fileRefID, documentName & extension)
        End Function

        ''' <summary>
        ''' The screens' form: the file keeps its own name and extension. The last two arguments
        ''' (False, Nothing in every caller) change nothing here.
        ''' </summary>
        Public Function UploadFile(filePathName As String, applicationTypeID As Integer?, clientID As Integer?, folderID As Integer?, documentName As String, isOverwrite As Boolean, extension As String) As FileUploadHelperResult
            ' A name or extension falls back to the file's own only when it is Nothing; an empty
            ' string is kept. For "C:\in\Report.pdf" with both Nothing, the file is saved as
            ' "Report" and ".pdf". isOverwrite is not passed on.
            Return UploadFile(filePathName, applicationTypeID, If(documentName, IO.Path.GetFileNameWithoutExtension(filePathName)), If(extension, IO.Path.GetExtension(filePathName)), clientID, folderID)
        End Function

        ''' <summary>
        ''' Errors are not thrown to the caller: each one is recorded in the ProcResult through
        ''' Finalise, so callers check Success.
        ''' </summary>
        Private Function SaveFileRef(fileName As String, fileExtension As String, applicationTypeID As Integer?, clientID As Integer?, folderID As Integer?, fileSize As Integer) As ProcResult
            ' FileRefID goes in as Nothing with InputOutput direction, and the procedure writes
            ' the new record's ID back into it.
            Dim params As New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.InputOutput, Nothing),
                ParameterHelper.CreateParameter("FileName", SqlDbType.VarChar, ParameterDirection.Input, fileName),
                ParameterHelper.CreateParameter("FileExtension", SqlDbType.VarChar, ParameterDirection.Input, fileExtension),
                ParameterHelper.CreateParameter("ApplicationTypeID", SqlDbType.Int, ParameterDirection.Input, applicationTypeID),
                ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, clientID),
                ParameterHelper.CreateParameter("FolderID", SqlDbType.Int, ParameterDirection.Input, folderID),
                ParameterHelper.CreateParameter("FileSize", SqlDbType.Int, ParameterDirection.Input, fileSize)
            }
            Dim result As New ProcResult With {.ProcName = "usp_SaveFileRef", .RootName = "FileRef", .Parameters = params, .ProcType = Enums.ProcType.SAVE}
            Dim credentials = RENNONOR.DataLayer.DBConnection.AppDbCredentials
            Dim conn As New Connection
            ' The start time is taken before the connection opens, so the time given to Finalise
            ' includes the open.
            Dim qstart As Long = Date.Now.Ticks
            Try
                ' A failed open becomes an exception so that it ends in the same Finalise path as
                ' other errors.
                If Not conn.OpenConn(credentials.Server, credentials.Database, credentials.UserName, credentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                Dim cmd As New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandText = result.ProcName,
                                                .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveFileRef)}
                cmd.Parameters.AddRange(params.ToArray)
                cmd.ExecuteNonQuery()
                ' A procedure that finishes without setting the ID counts as a failure. This stops
                ' UploadFile from storing content under an empty name.
                If cmd.Parameters("@FileRefID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for FileRefID")
                End If
                result.ReturnValue = cmd.Parameters("@FileRefID").Value
                result.Finalise(Nothing, qstart)
            Catch ex As SqlException
                result.Finalise(Nothing, qstart, , , ex)
            Catch ex As Exception
                result.Finalise(Nothing, qstart, , ex)
            Finally
                ' Runs on every path, so the connection is released even after a failed open or
                ' command.
                conn.Dispose()
            End Try
            Return result
        End Function

        ''' <summary>
        ''' usp_DeleteFileRef of the record just saved.
        ''' </summary>
        Private Sub DeleteFileRef(fileRefID As Integer?)
            Dim credentials = RENNONOR.DataLayer.DBConnection.AppDbCredentials
            Dim conn As New Connection
            Try
                ' If the connection will not open, the delete is skipped without error. Because
                ' there is no Catch, a failing command propagates out of UploadFile instead of
                ' returning a result.
                If conn.OpenConn(credentials.Server, credentials.Database, credentials.UserName, credentials.Password) Then
                    Dim cmd As New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandText = "usp_DeleteFileRef",
                                                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteFileRef)}
                    cmd.Parameters.Add(ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, fileRefID))
                    cmd.ExecuteNonQuery()
                End If
            Finally
                conn.Dispose()
            End Try
        End Sub

    End Module
End Namespace
