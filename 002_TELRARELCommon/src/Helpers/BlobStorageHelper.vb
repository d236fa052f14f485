Imports Azure.Storage
Imports Azure.Storage.Blobs
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures

Namespace Helpers
    ''' <summary>
    ''' Reads and writes the stored files (FileRef) in blob storage. The account comes from a
    ''' RemoteServer record: SERVERNAME is the blob endpoint (or a full storage connection string),
    ''' USERNAME the account name and LOGINPASSWORD its key. No method throws: failures come back
    ''' as critical errors.
    ''' </summary>
    Public Class BlobStorageHelper

        ''' <summary>
        ''' The kinds of stored file, one container each (the lower-case name).
        ''' </summary>
        Public Enum FileRefBlobType_enum
            ''' <summary>
            ''' The member name lower-cased is the container, so Input reads and writes "input" and
            ''' Output "output".
            ''' </summary>
            Input = 1
            Output = 2
        End Enum

        ''' <summary>
        ''' Used when the first constructor gets no container name; it is the same container Output
        ''' maps to.
        ''' </summary>
        Private Const DEFAULT_CONTAINER As String = "output"

        Private ReadOnly _remoteServerID As Integer
        Private ReadOnly _containerName As String
        ''' <summary>
        ''' The container for this instance's server and container name; while it is Nothing, every
        ''' public method connects first.
        ''' </summary>
        Private _container As BlobContainerClient

        Public Sub New(remoteServerID As Integer, Optional containerName As String = Nothing)
            _remoteServerID = remoteServerID
            _containerName = If(containerName, DEFAULT_CONTAINER)
        End Sub

        Public Sub New(blobType As FileRefBlobType_enum)
            ' Always the blob-storage RemoteServer record, with the container picked by the kind
            ' of file.
            Me.New(Enums.RemoteServer.BlobStorage, blobType.ToString.ToLower)
        End Sub

#Region "Public Methods"

        ''' <summary>
        ''' The names of the stored files (those starting with prefix, when one is given).
        ''' </summary>
        Public Function GetBlobList(Optional prefix As String = Nothing) As (JobHelperResult, List(Of String))
            Dim names As New List(Of String)
            Dim result = Connect()
            If result.IsCriticalError Then Return (result, names)
            Try
                ' Nothing as prefix lists every file in the container; a failure part-way returns
                ' the error together with the names read so far.
                For Each item In _container.GetBlobs(prefix:=prefix)
                    names.Add(item.Name)
                Next
            Catch ex As Exception
                Return (New JobHelperResult(ex, $"An error occurred while listing the stored files"), names)
            End Try
            Return (New JobHelperResult(), names)
        End Function

        Public Function DownloadMemoryStream(fileStorageName As String) As (jobHelperResult As JobHelperResult, memoryStream As IO.MemoryStream)
            Dim stream As New IO.MemoryStream
            Dim result = Connect()
            ' The empty stream is still returned on failure, so the caller always gets a stream
            ' object back.
            If result.IsCriticalError Then Return (result, stream)
            Try
                _container.GetBlobClient(fileStorageName).DownloadTo(stream)
                ' Rewound so the caller reads from the start, not from the end where DownloadTo
                ' left it.
                stream.Position = 0
            Catch ex As Exception
                Return (New JobHelperResult(ex, $"An error occurred while downloading '{fileStorageName}'"), stream)
            End Try
            Return (New JobHelperResult(), stream)
        End Function

        ''' <summary>
        ''' Writes the stored file to folder\fileName.fileExtension, creating the folder.
        ''' </summary>
        Public Function DownloadFile(fileStorageName As String, fileName As String, fileExtension As String, folder As String) As JobHelperResult
            Dim download = DownloadMemoryStream(fileStorageName)
            If download.jobHelperResult.IsCriticalError Then Return download.jobHelperResult
            Try
                IO.Directory.CreateDirectory(folder)
                ' ChangeExtension replaces any existing extension: "report.txt" with "pdf" gives
                ' "report.pdf", and "report" also gives "report.pdf"; an empty extension keeps
                ' fileName as given.
                Dim target As String = IO.Path.Combine(folder, If(String.IsNullOrEmpty(fileExtension), fileName, IO.Path.ChangeExtension(fileName, fileExtension)))
                IO.File.WriteAllBytes(target, download.memoryStream.ToArray)
            Catch ex As Exception
                Return New JobHelperResult(ex, $"An error occurred while saving '{fileName}'")
            End Try
            Return New JobHelperResult()
        End Function

        Public Function UploadFile(fileStorageName As String, content As Byte()) As JobHelperResult
            Dim result = Connect()
            If result.IsCriticalError Then Return result
            Try
                Using stream As New IO.MemoryStream(content)
                    ' An existing file with the same name is replaced.
                    _container.GetBlobClient(fileStorageName).Upload(stream, overwrite:=True)
                End Using
            Catch ex As Exception
                Return New JobHelperResult(ex, $"An error occurred while storing '{fileStorageName}'")
            End Try
            Return New JobHelperResult()
        End Function

        Public Function DeleteFile(fileStorageName As String, Optional isIgnoreMissing As Boolean = False) As JobHelperResult
            Dim result = Connect()
            If result.IsCriticalError Then Return result
            Try
                ' Delete fails when the file is absent and that failure becomes the returned
                ' error; DeleteIfExists turns a missing file into a success.
                If isIgnoreMissing Then
                    _container.GetBlobClient(fileStorageName).DeleteIfExists()
                Else
                    _container.GetBlobClient(fileStorageName).Delete()
                End If
            Catch ex As Exception
                Return New JobHelperResult(ex, $"An error occurred while deleting '{fileStorageName}'")
            End Try
            Return New JobHelperResult()
        End Function

#End Region

        ''' <summary>
        ''' Reads the RemoteServer record once and opens (creating if needed) the container.
        ''' </summary>
        Private Function Connect() As JobHelperResult
            ' A connection made once serves every later call on this instance.
            If _container IsNot Nothing Then Return New JobHelperResult()
            Dim server = RENNONOR.DataLayer.RemoteServer.Get(_remoteServerID, Nothing)
            ' Anything other than exactly one row, including a failed read, is reported using the
            ' read's own result.
            If Not server.Success OrElse Not server.IsSingleRow Then
                Return New JobHelperResult(server, server.Success, False, "The storage server could not be read")
            End If
            Try
                Dim row As DataRow = server.Data.Rows(0)
                Dim endpoint As String = row.Field(Of String)(RemoteServer.Fields.SERVERNAME)
                Dim service As BlobServiceClient
                ' An "=" is what tells the connection-string form from a bare endpoint URI; only
                ' the URI form uses USERNAME and LOGINPASSWORD as the shared key.
                If endpoint.Contains("=") Then
                    service = New BlobServiceClient(endpoint)
                Else
                    service = New BlobServiceClient(New Uri(endpoint), New StorageSharedKeyCredential(row.Field(Of String)(RemoteServer.Fields.USERNAME), row.Field(Of String)(RemoteServer.Fields.LOGINPASSWORD)))
                End If
                Dim container = service.GetBlobContainerClient(_containerName)
                container.CreateIfNotExists()
                ' Stored only after CreateIfNotExists succeeds, so a failed connect leaves
                ' _container as Nothing and the next call tries again.
                _container = container
            Catch ex As Exception
                Return New JobHelperResult(ex, $"An error occurred while connecting to the storage server")
            End Try
            Return New JobHelperResult()
        End Function

    End Class
End Namespace
