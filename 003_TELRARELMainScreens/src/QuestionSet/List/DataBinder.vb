Namespace QuestionSet.List
    ''' <summary>
    ''' Loads the question grid, merges back rows whose last save failed, and saves deletions and
    ''' edits row by row.
    ''' </summary>
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean

        Public Sub New(configuration As Configuration)
            IsDirty = False
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Any failure while loading ends up in SetAbortAndClose, and the Finally block then
        ''' reports it through MainForm.ScreenCriticalError.
        ''' </summary>
        Public Sub Refresh_Grid()
            Try
                With _cfg.Fields
                    RefreshGridCombos_Grid()

                    RefreshGridCombos_Grid()

                    Grid_DATA.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.QuestionSet.Get()

                    ' A failed question load stops the refresh before any grid state changes, and
                    ' the ScreenDataException handler passes on its message parts.
                    If Not Grid_DATA.CacheItem.Success Then
                        Throw New TELRAREL.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
                    End If

                    .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                    Dim tempTable As DataTable = Grid_DATA.CacheItem.Data

                    'Add required columns to data table
                    tempTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    ' These defaults mark freshly loaded rows as valid, not deleted, unchanged and
                    ' error free. Grid_Save filters on the deleted and changed flags, so untouched
                    ' rows are never sent.
                    tempTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    tempTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    tempTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    tempTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    'Check for any error data returned by last save operation
                    If .Grid.ErrorData IsNot Nothing Then
                        'We have an error so we need to go through the original table
                        'and add any rows where the sections ID doesn't exist in the new data 
                        'set. [If the id exists in the original data, we know it has been
                        'deleted by another user].
                        Dim deletedRows As New List(Of String)
                        For Each errorRow As DataRow In .Grid.ErrorData.Rows
                            ' A Nothing QuestionID means the failed row was never stored, so it is
                            ' treated as a new record.
                            Dim questionId As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.QuestionID.ColumnName)

                            If questionId.HasValue Then
                                ' Rows are matched on QuestionID, and only the first match is
                                ' overwritten.
                                Dim rowExists As IEnumerable(Of DataRow) = From row As DataRow In tempTable.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.QuestionID.ColumnName) = questionId Select row

                                ' No match means the row is gone from the reloaded data. Only the
                                ' error text from its first '*' onward is listed to the user.
                                If Not rowExists.Any Then
                                    'Find which column has data, to get the error message from.
                                    Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

                                    'Get the relevant text that displays for the user, and add it 
                                    'to the list of rows that will be cited during the display of the error.
                                    deletedRows.Add($"{Fields.Grid_Columns.QuestionID.ColumnName}: {questionId}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf}")
                                Else
                                    'This row exists in the original data set, so update its data 
                                    'with the error data.
                                    tempTable.Rows(tempTable.Rows.IndexOf(rowExists(0))).ItemArray = errorRow.ItemArray
                                End If
                            Else
                                'This is a new record so, set it at the front of the datatable
                                Dim addedRow As DataRow = tempTable.NewRow()
                                ' ItemArray copies by position. This relies on ErrorData being a
                                ' clone of the previous grid table, with the same columns added in
                                ' the same order.
                                addedRow.ItemArray = errorRow.ItemArray  'Make deep copy
                                ' Each new row goes to index 0, so failed new rows A then B show
                                ' as B, A.
                                tempTable.Rows.InsertAt(addedRow, 0)
                            End If
                        Next

                        ' The message appears only when at least one error row could not be placed
                        ' on the grid.
                        If deletedRows.Count > 0 Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, deletedRows.ToArray)}", False)
                        End If

                        'Show the error data button ONLY if we find any 'validation' errors.
                        'NOTE: 'ValidationErrorCount' > 0 should only show when there has been
                        'a validation fail, and they have pressed the save button.
                        If .Grid.ErrorData.Rows.Count > deletedRows.Count Then
                            ' Example: 3 error rows with 1 unplaced leaves the error button
                            ' visible but disabled. With all 3 unplaced it is hidden.
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                        End If

                        .Grid.IsInsertable = False 'Adding deleted rows to the grid can cause strange data problems

                        Fields.Grid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                        Fields.Grid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

                        ' Grid_Save does nothing unless the grid is dirty. The merged rows keep
                        ' their copied changed and deleted flags, so the next save resubmits them.
                        .Grid.IsDirty = True
                    Else
                        'Hide the error data button if there are no errors to show.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden

                        .Grid.IsInsertable = True

                        Fields.Grid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                        Fields.Grid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                        ' A clean reload has nothing pending to save.
                        .Grid.IsDirty = False
                    End If

                    'Make sure error data is cleared (so subsequent calls to this routine,
                    'determines empty error data - normal behaviour)
                    .Grid.ErrorData = Nothing

                    'Lastly, refresh the grid.
                    .Grid.RefreshGrid(tempTable, Nothing)

                    ' The permission changes above take effect only once this is applied.
                    .Grid.ControlPermissions.ApplyPermissionType()
                End With
            Catch seEx As TELRAREL.Common.Structures.ScreenDataException
                ' Both handlers only record the abort. The Finally block reports it.
                _cfg.SetAbortAndClose(seEx, seEx.Message, seEx.ParameterText, seEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' On the success path IsAbortAndClose is not set, so nothing is shown.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Fills the ReportSectionID combo. A failed load throws, and the caller's handlers deal
        ''' with it.
        ''' </summary>
        Private Sub RefreshGridCombos_Grid()
            With _cfg.Fields
                'Get data for combo boxes on grid from appropriate cache items
                Grid_DATA.ReportSectionID_CACHEITEM = TELRAREL.Common.Helpers.RENNONOR.DataLayer.ReportSection.Get

                'Throw and exception if the any of the grid combo box return data is invalid.
                If Not Grid_DATA.ReportSectionID_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(Grid_DATA.ReportSectionID_CACHEITEM, False, False)

                'Set the combobox data.
                .Grid.SetComboData(Fields.Grid_Columns.ReportSectionID, Grid_DATA.ReportSectionID_CACHEITEM?.Data)
            End With
        End Sub

        ''' <summary>
        ''' Deletions run first. Changed rows that are also flagged deleted are then skipped, so no
        ''' row is both deleted and saved. The return value comes from the grid even when nothing
        ''' was dirty.
        ''' </summary>
        Public Function Grid_Save() As Boolean
            With _cfg.Fields
                ' The counts are reset only when there is something to save.
                If .Grid.IsDirty Then
                    'Reset Grid.SuccessCount and Grid.ErrorCount
                    .Grid.ResetCounts()

                    'Process all deleted rows - pass 1
                    For Each deletedRow As DataRow In (From r As DataRow In .Grid.Data Where r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select r)
                        'Call remove function for this grid row's data silo row here. The grid has already set it's own DeletedCount and the routine below will set the grids Success/Error counts.
                        Dim deleteResult As Common.DAL.Framework.ProcResult = TELRAREL.Common.Helpers.RENNONOR.DataLayer.QuestionSet.Delete(deletedRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.QuestionSet.Fields.QUESTIONID))

                        'Error handling for failed "Database Delete" for grid row. Use overloads, cascade and logging as required.
                        If Not deleteResult.Success Then
                            'If the save response returns 'not validation' AND ALSO no underline column has been found, log the error.
                            'The user may be trying to save a row that has been updated or deleted by another user.
                            If deleteResult.IsNotValidation Then MainForm.LogScreenProcResultError(deleteResult)

                            'Update status flag and message for the row
                            deletedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, deleteResult.UserErrorMessage())
                            ' The flag and text set here travel with the row into ErrorData and
                            ' reappear after the next Refresh_Grid.
                            deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                            'Add row to the error collection
                            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone()
                            ' ErrorData is created only on the first failure. When every row
                            ' succeeds it stays Nothing, and Refresh_Grid takes its normal branch.
                            .Grid.ErrorData.ImportRow(deletedRow)

                            ' Every failed delete counts as an error, whether or not it was
                            ' logged.
                            .Grid.ErrorCount += 1
                        Else
                            'DataRow deleted, update grid-level status variables
                            .Grid.SuccessCount += 1
                        End If
                    Next

                    'Process all changed rows (insert/update both use save button)
                    For Each changedRow As DataRow In (From r As DataRow In .Grid.Data Where r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso
                                                      Not r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select r)

                        'Call save function for this grid row's data silo row here. 
                        Dim saveResult As Common.DAL.Framework.ProcResult = TELRAREL.Common.Helpers.RENNONOR.DataLayer.QuestionSet.Save(changedRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.QuestionSet.Fields.QUESTIONID), changedRow.Field(Of String)(TELRAREL.Common.DAL.Silos.QuestionSet.Fields.QUESTIONTEXT), changedRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.QuestionSet.Fields.SORTORDER), changedRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.QuestionSet.Fields.REPORTSECTIONID))

                        'Error handling for failed "Database save" for grid row. Use overloads, cascade and logging as required.
                        If Not saveResult.Success Then
                            'If the save response returns 'not validation' AND ALSO no underline column has been found, log the error.
                            'The user may be trying to save a row that has been updated or deleted by another user.
                            If saveResult.IsNotValidation Then MainForm.LogScreenProcResultError(saveResult)

                            'Update status flag and message for the row
                            changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, saveResult.UserErrorMessage())
                            ' Failed saves are flagged the same way as failed deletes, so the grid
                            ' can show them after reload.
                            changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                            'Add row to the error collection
                            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone()
                            ' Failed changed rows join any failed deletes in the same ErrorData
                            ' table.
                            .Grid.ErrorData.ImportRow(changedRow)

                            .Grid.ErrorCount += 1
                        Else
                            'DataRow saved, update grid-level status variables
                            .Grid.SuccessCount += 1
                        End If
                    Next
                End If

                ' IsSuccess is read from the grid after both passes have updated its counts.
                Return .Grid.IsSuccess
            End With
        End Function
    End Class
End Namespace
