' Handles presave validation and a download-all button for the tax return file details screen.
' Each handler returns an ICustomMethodResult that signals success, validation, cancel or error.
' Main_PreSave blocks saving while files are listed but no file type is chosen.
' DownloadAllButton_Click asks for a folder and fetches each grid row's file reference record. It
' downloads every blob into a subfolder named after its file subtype, stops at the first failure,
' and then opens the folder. Both read screen state through _cfg.Fields.
Imports TELRAREL.Common.Helpers

Namespace TaxReturnFile.Details
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods
    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' The check applies only when the file list has items. An empty list passes whether or not a
    ''' type is selected.
    ''' </summary>
    Friend Function Main_PreSave(sender As Object, e As EventArgs) As TELRAREL.Common.Structures.ICustomMethodResult
      With _cfg.Fields
        If .FileListBox.Items.Any Then
          'so if there is a file present, then you need to select a type now
          If Not .FileSubTypeIDComboBox.SelectedValue.HasValue Then Return New TELRAREL.Common.Structures.CustomMethodValidation("Please select a File Type")
        End If
      End With

      Return New TELRAREL.Common.Structures.CustomMethodSuccess()
    End Function

    Friend Function DownloadAllButton_Click(sender As Object, e As EventArgs) As TELRAREL.Common.Structures.ICustomMethodResult
      With _cfg.Fields
        If Not .HasTaxReturnFile Then Return New TELRAREL.Common.Structures.CustomMethodValidation("This TDO has no files")

        Dim chosenLocationFolder As String = MainFormHelpers.ShowFolderBrowserDialog("Please select the location where the files will be downloaded to:")
        ' Nothing from the dialog is treated as the user backing out and yields a cancel result,
        ' not an error.
        If chosenLocationFolder Is Nothing Then
          Return New TELRAREL.Common.Structures.CustomMethodCancel()
        End If

        ' Colons are stripped from the tax return name before it is used as a folder name, so "A:
        ' B" becomes "A B".
        chosenLocationFolder = System.IO.Path.Combine(chosenLocationFolder, .TaxReturnFullName.Replace(":", "")) 'make the folder
        'copy the files into that folder with the correct file name
        Dim azure As New TELRAREL.Common.Helpers.BlobStorageHelper(7)

        ' Any failing row returns at once. Files already downloaded for earlier rows stay on disk,
        ' and ViewFolder is not reached.
        For Each dr As DataRow In .TaxReturnFileGrid.Data.Rows
          'get the file ref record
          Dim res = RENNONOR.DataLayer.FileRef.Get(dr.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturnFile.Fields.FILEREFID))
          If Not res.Success Then Return New TELRAREL.Common.Structures.CustomMethodError(res)
          ' Each grid row must resolve to exactly one file reference record.
          If Not res.IsSingleRow Then Return New TELRAREL.Common.Structures.CustomMethodSingleRowDataError(res)

          ' The target is chosen folder \ tax return name \ subtype admin name.
          Dim path As String = System.IO.Path.Combine(chosenLocationFolder, res.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.FileRef.Fields.FILESUBTYPEADMINNAME)) 'use the names of the file types for the names of the sub folders

          Dim fileRefId As String = res.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.FileRef.Fields.FILEREFID).ToString()
          Dim fileName = res.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.FileRef.Fields.FILENAME)
          Dim fileExtension = res.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.FileRef.Fields.FILEEXTENSION)
          Dim result = azure.DownloadFile(fileRefId, fileName, fileExtension, path)

          ' Only critical errors stop the loop; any other result lets the next row proceed.
          If result.IsCriticalError Then Return New TELRAREL.Common.Structures.CustomMethodError(result.CriticalErrorMessage)
        Next

        MainFormHelpers.ViewFolder(chosenLocationFolder)

        Return New TELRAREL.Common.Structures.CustomMethodSuccess()
      End With
    End Function

  End Class
End Namespace
