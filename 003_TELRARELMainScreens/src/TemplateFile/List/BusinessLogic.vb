' Drives the template file list screen's buttons, keys and grid events. The add button and the
' grid's edit button both open the editor dialog and refresh the list when the dialog did not end
' in Cancel or reported a row-version check. The download and view buttons act on the row's
' FileRefID. A double click runs the edit-button path when that button may be used.
' RefreshGrids_GridTab reloads the grid through DataBinder only when the screen, the grid or its
' cached data calls for it.
Imports TELRAREL.Common.Helpers
Namespace TemplateFile.List
    ''' <summary>
    ''' Handles key presses, the add button and grid events for the template file list. Any failure is turned into
    ''' abort-and-close on the shared configuration.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

        Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#Region "ADDREMOTESERVERButton"

        ''' <summary>
        ''' Opens the editor for a new template file. The list is refreshed after a save, and after
        ''' a cancel when row-version validation was flagged.
        ''' </summary>
        Public Sub ADDTEMPLATEFILEBUTTON_Click(sender As Object, e As EventArgs)
            ' A SpawnParameters with no TemplateFileID opens the editor for a new template file.
            Dim returnValue As RalnoRo.WinForms.Layout.Screens.ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.TemplateFile.Editor.Configuration), New Screens.TemplateFile.Editor.SpawnParameters)
            If returnValue.Result <> DialogResult.Cancel OrElse returnValue.HasRowVersionValidation Then _cfg.Refresh()
        End Sub

#End Region

#Region "Methods"

        Public Sub KeyDown(e As KeyEventArgs)

            Try

                With _cfg

                    ' F11 and Alt+C leave early; every other key also reaches the end with no
                    ' action, so the Try only matters if something inside it throws.
                    If e.KeyCode = Keys.F11 Then
                        'run default action
                        Return
                    End If

                    ' = binds tighter than And, so this reads Alt held and key C; And evaluates
                    ' both sides.
                    If (e.Alt And e.KeyCode = Keys.C) Then

                        'run default action
                        Return
                    End If

                End With

            Catch dex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs after either catch, and also if the flag was already set, so the
                ' critical-error screen is raised once whichever way the abort came about.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region "Event Handlers"

        ''' <summary>
        ''' Configuration.Refresh calls this with Nothing arguments whenever the grid tab is
        ''' selected; the grid itself is initialised on first use.
        ''' </summary>
        Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            ' Reloads on the first show, when the grid is marked dirty (Refresh_Grid leaves it
            ' dirty after merging error rows), or when Grid_DATA.IsValid returns False.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then

                _cfg.DataBinder.Refresh_Grid()
                ' Set after every reload, so the grid's dependent controls are enabled once data
                ' is present.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

            End If

        End Sub

        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                ' buttonName is matched against the GRID_ constants; any other name does nothing.
                Select Case buttonName
                    Case GRID_DOWNLOADFILEBUTTON
                        ' DataRow?. gives Nothing when the row has no data row, which DownloadFile
                        ' treats as no file and ignores.
                        DownloadFile(row.DataRow?.Field(Of Integer?)(Common.DAL.Silos.TemplateFile.Fields.FILEREFID))
                    Case GRID_VIEWFILEBUTTON
                        MainFormHelpers.ViewItem(row.DataRow?.Field(Of Integer?)(Common.DAL.Silos.TemplateFile.Fields.FILEREFID))
                    Case GRID_EDITTEMPLATEFILEBUTTON
                        ' Rows with no TemplateFileID, such as error rows for records that are not
                        ' saved yet, do not open the editor.
                        If row.Value(.Grid_Columns.TemplateFileID) IsNot Nothing Then
                            ' The row's id becomes the editor's spawn id, so the editor opens on
                            ' that record; the refresh rule is the same as for the add button.
                            Dim returnValue As RalnoRo.WinForms.Layout.Screens.ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.TemplateFile.Editor.Configuration), New Screens.TemplateFile.Editor.SpawnParameters With {.TemplateFileID = CType(row.Value(Fields.Grid_Columns.TemplateFileID), Integer?)})
                            If returnValue.Result <> DialogResult.Cancel OrElse returnValue.HasRowVersionValidation Then _cfg.Refresh()
                        End If
                End Select

            End With

        End Sub

        ''' <summary>
        ''' Saves the template's stored file, under its own name, in the folder the user chooses and
        ''' opens that folder. A cancelled choice does nothing.
        ''' </summary>
        Private Sub DownloadFile(fileRefID As Integer?)
            ' A row without a file reference leaves before any lookup.
            If Not fileRefID.HasValue Then Exit Sub
            Dim fileRef = RENNONOR.DataLayer.FileRef.Get(fileRefID)
            ' A failed read or a result that is not exactly one row throws; neither this method
            ' nor Grid_ButtonClick catches it.
            If Not fileRef.Success Then Throw New Common.Structures.ScreenDataException(fileRef, False)
            If Not fileRef.IsSingleRow Then Throw New Common.Structures.ScreenDataException(fileRef, True)
            ' The folder is asked for only after the record is confirmed, so a bad id fails before
            ' any dialog appears.
            Dim folder As String = MainFormHelpers.ShowFolderBrowserDialog("Please select the location where the file will be downloaded to:")
            If folder Is Nothing Then Exit Sub
            With fileRef.Data.Rows(0)
                ' The stored object is found by its storage name and written into the folder using
                ' the recorded file name and extension.
                Dim result = New BlobStorageHelper(BlobStorageHelper.FileRefBlobType_enum.Output).DownloadFile(.Field(Of String)(Common.DAL.Silos.FileRef.Fields.FILESTORAGENAME), .Field(Of String)(Common.DAL.Silos.FileRef.Fields.FILENAME), .Field(Of String)(Common.DAL.Silos.FileRef.Fields.FILEEXTENSION), folder)
                ' On a critical error the message is shown and the folder is not opened.
                If result.IsCriticalError Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.CriticalErrorMessage)
                    Exit Sub
                End If
            End With
            MainFormHelpers.ViewFolder(folder)
        End Sub

        Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                ' AndAlso binds tighter than OrElse, so an Enabled edit button always allows the
                ' double click, while a Visible one allows it only when it is neither a data
                ' action nor modal.
                If .Grid_Columns.EditTemplateFileButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse .Grid_Columns.EditTemplateFileButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible AndAlso Not .Grid_Columns.EditTemplateFileButton.IsDataAction AndAlso Not .Grid_Columns.EditTemplateFileButton.ControlPermissions.IsModal Then
                    ' Reuses the edit-button path so a double click opens the editor exactly as
                    ' the button would.
                    Grid_ButtonClick(sender, GRID_EDITTEMPLATEFILEBUTTON, row)
                End If

            End With

        End Sub

#End Region

    End Class
End Namespace
