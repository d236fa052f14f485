' Button handlers for attaching a file to a help-text entry in the editor. Both handlers write the
' file reference ID and displayed file name into the shared fields. On a normal change, they mark
' the data binder dirty and then refresh control permissions, so the edit counts as unsaved and
' the controls reflect the new state. Selecting a file reads a filter from a single file-subtype
' row, shows an open-file dialog, uploads the chosen file and stores the upload's ID and name.
Imports System.IO
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace HelpText.Editor
Public Class CustomMethods : Inherits RalnoRo.WinForms.Base.CustomMethods
    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub


#Region "Screens.HelpText.Editor"

    ''' <summary>
    ''' Detaches the file by clearing both the ID and the displayed name. This handler always
    ''' returns success.
    ''' </summary>
    Friend Function Main_ClearFileButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult

        With _cfg.Fields
            .FileRefID = Nothing
            .FileRefFullNameTextBox.Value = Nothing
        End With

        ' The dirty flag is set before the refresh so that the permission check sees the unsaved
        ' change.
        _cfg.DataBinder.IsDirty = True
        _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)

        Return New CustomMethodSuccess()

    End Function

    Friend Function Main_SelectFileButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult

        With _cfg.Fields
            ' The subtype lookup must succeed and return exactly one row. Otherwise the handler
            ' returns an error before any dialog is shown.
            Dim fileTypeCacheItem = RENNONOR.DataLayer.FileSubType.Get(5, False, Nothing)
            If Not fileTypeCacheItem.Success Then Return New CustomMethodError(fileTypeCacheItem)
            If Not fileTypeCacheItem.IsSingleRow Then Return New CustomMethodSingleRowDataError(fileTypeCacheItem)

            ' Builds a dialog filter in the form "<FILEFILTER>|<EXTENSIONLIST>;". For example,
            ' "Documents" and "*.pdf;*.doc" give "Documents|*.pdf;*.doc;".
            Dim defaultFilter As String = fileTypeCacheItem.Data.Rows(0).Field(Of String)(Silos.FileSubType.Fields.FILEFILTER) & _
                                          "|" & fileTypeCacheItem.Data.Rows(0).Field(Of String)(Silos.FileSubType.Fields.EXTENSIONLIST) & ";"

            Dim selectFileParameters As String = MainFormHelpers.ShowOpenFileDialog("Choose file to upload", Nothing, defaultFilter, Nothing)
            ' A null or empty path, as when the dialog is cancelled, returns success without
            ' touching any field.
            If selectFileParameters IsNot Nothing AndAlso selectFileParameters <> "" Then
                Dim result As FileUploadHelperResult = FileUploadHelper.UploadFile(selectFileParameters, 35, Nothing, Nothing, Nothing, False, Nothing)
                ' A critical upload error clears both fields so that no stale reference remains.
                ' This path returns without marking the binder dirty or refreshing permissions.
                If result.IsCriticalError Then
                    .FileRefID = Nothing
                    .FileRefFullNameTextBox.Value = Nothing
                    Return New CustomMethodError(String.Format("{0} uploading the file, please try again.", "An error occurred while"))
                End If
                ' Any result that is not a critical error is accepted, and its ID and file name
                ' are stored.
                .FileRefID = result.FileRefID

                .FileRefFullNameTextBox.Value = result.FileName

                _cfg.DataBinder.IsDirty = True

                _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
            End If

            Return New CustomMethodSuccess()
        End With
    End Function

#End Region

End Class
End Namespace
