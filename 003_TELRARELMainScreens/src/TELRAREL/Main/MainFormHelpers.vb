Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace Global.TELRAREL.Main
    ''' <summary>
    ''' File, folder and link actions the screens ask of the main window.
    ''' </summary>
    Public Module MainFormHelpers

        ''' <summary>
        ''' Opens a link (e.g. a postcode map URL) in the program the system has for it. Nothing or an
        ''' empty link does nothing.
        ''' </summary>
        Public Sub ViewItem(url As String)
            If String.IsNullOrWhiteSpace(url) Then Exit Sub
            Process.Start(New ProcessStartInfo(url) With {.UseShellExecute = True})
        End Sub

        ''' <summary>
        ''' Downloads a stored file (FileRef) to the temp folder under its own name and opens it.
        ''' </summary>
        Public Sub ViewItem(fileRefID As Integer?)
            If Not fileRefID.HasValue Then Exit Sub

            Dim fileRef As DAL.Framework.CacheItem = RENNONOR.DataLayer.FileRef.Get(fileRefID)
            If Not fileRef.Success Then Throw New Structures.CacheItemException(fileRef)
            If Not fileRef.IsSingleRow Then Throw New Structures.CacheItemException(fileRef, True)

            Dim blobHelper As New BlobStorageHelper(BlobStorageHelper.FileRefBlobType_enum.Output)
            Dim download As (jobHelperResult As Structures.JobHelperResult, memoryStream As IO.MemoryStream) =
                blobHelper.DownloadMemoryStream(fileRef.Data.Rows(0).Field(Of String)(DAL.Silos.FileRef.Fields.FILESTORAGENAME))
            If download.jobHelperResult.IsCriticalError Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(download.jobHelperResult.CriticalErrorMessage)
                Exit Sub
            End If

            Dim fileName As String = fileRef.Data.Rows(0).Field(Of String)(DAL.Silos.FileRef.Fields.FILENAME)
            Dim extension As String = fileRef.Data.Rows(0).Field(Of String)(DAL.Silos.FileRef.Fields.FILEEXTENSION)
            Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), RENNONOR.AppNamespace, fileRefID.Value.ToString())
            IO.Directory.CreateDirectory(folder)
            Dim filePath As String = IO.Path.Combine(folder, IO.Path.ChangeExtension(fileName, extension))
            IO.File.WriteAllBytes(filePath, download.memoryStream.ToArray())
            ViewItem(filePath)
        End Sub

        ''' <summary>
        ''' MainForm.LogScreenProcResultError, for the screens that call it unqualified.
        ''' </summary>
        Public Sub LogScreenProcResultError(result As DAL.Framework.ProcResult, Optional sourceFile As String = Nothing, Optional methodName As String = Nothing)
            MainForm.LogScreenProcResultError(result, sourceFile, methodName)
        End Sub

        ''' <summary>
        ''' Opens a folder in the system's file browser.
        ''' </summary>
        Public Sub ViewFolder(path As String)
            If String.IsNullOrWhiteSpace(path) OrElse Not IO.Directory.Exists(path) Then Exit Sub
            ViewItem(path)
        End Sub

        ''' <summary>
        ''' Asks for one existing file; Nothing when the user cancels.
        ''' </summary>
        Public Function ShowOpenFileDialog(title As String, Optional initialDirectory As String = Nothing, Optional filter As String = Nothing, Optional fileName As String = Nothing) As String
            Using dialog As New OpenFileDialog With {.Title = title, .CheckFileExists = True, .Multiselect = False}
                If Not String.IsNullOrEmpty(initialDirectory) Then dialog.InitialDirectory = initialDirectory
                If Not String.IsNullOrEmpty(filter) Then dialog.Filter = filter
                If Not String.IsNullOrEmpty(fileName) Then dialog.FileName = fileName
                If dialog.ShowDialog() <> DialogResult.OK Then Return Nothing
                Return dialog.FileName
            End Using
        End Function

        ''' <summary>
        ''' Asks for a folder; Nothing when the user cancels.
        ''' </summary>
        Public Function ShowFolderBrowserDialog(description As String) As String
            Using dialog As New FolderBrowserDialog With {.Description = description, .ShowNewFolderButton = True}
                If dialog.ShowDialog() <> DialogResult.OK Then Return Nothing
                Return dialog.SelectedPath
            End Using
        End Function

    End Module
End Namespace
