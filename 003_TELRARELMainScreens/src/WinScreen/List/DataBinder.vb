Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.SelectionLists
Imports RalnoRo.WinForms.Controls.Tabs
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace WinScreen.List

#Region "DATA BINDER"
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

        ' <summary>
        ' The Constructor.
        ' </summary>
        ' <param name="configuration">The Screen Configuration.</param>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ' <summary>
        ' Refresh the Main Grid data.
        ' </summary>
        Public Sub Refresh_Grid()
            Dim f As Fields = _cfg.Fields

            Try
                ' *
                ' * Refresh the Combo collections.
                ' *
                ' Note that this Grid is not re-created here if _Initialised is True (as opposed to the Main Grid). So we need the Combo collections to be refreshed.
                RefreshGridCombos_Grid()

                ' *
                ' * Retrieve the data.
                ' *
                Grid_DATA.CacheItem = RENNONOR.DataLayer.WinScreen.Get(f.QuestionIDFilterComboBox.SelectedValue)

                ' The result of the data operation is checked here.
                If Not Grid_DATA.CacheItem.Success Then
                    ' Throw an Exception with the Result object.
                    Throw New ScreenDataException(Grid_DATA.CacheItem)
                End If

                ' Reset any Permissions that may have been set at the current Modal level.
                f.Grid.ControlPermissions.ResetModalPermissionType()

                ' Move the data to a local field.
                Dim dt As DataTable = Grid_DATA.CacheItem.Data

                ' These working columns must exist before error rows are copied in below, because
                ' each error row's ItemArray carries them and must match the column count. The
                ' defaults make every loaded row start as valid, not deleted, unchanged and
                ' without error.
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                If f.Grid.ErrorData IsNot Nothing Then
                    Dim reReadRows As List(Of String) = New List(Of String)

                    ' Re-read items from the error table and put them into the appropriate rows of the new table.
                    For Each errorRow As DataRow In f.Grid.ErrorData.Rows

                        Dim WinScreenID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.WinScreenID.ColumnName)
                        ' A failed row with no WinScreenID has nothing in the loaded data to
                        ' match, so it is added again as a new row at the top of the grid.
                        If WinScreenID IsNot Nothing Then
                            Dim matchingRows = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.WinScreenID.ColumnName) = WinScreenID Select row

                            ' The record has been changed or deleted since the failed save, so the
                            ' error is listed in a message instead of being shown in a row.
                            If Not matchingRows.Any Then
                                Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                reReadRows.Add($"{Fields.Grid_Columns.WinScreenID.ColumnName}: {WinScreenID}{vbNewLine}{If(errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine, "")}")
                            Else
                                ' Replaces the freshly loaded row with the failed row's values, so
                                ' the user's unsaved edits, error flag and error text reappear in
                                ' place of the stored copy.
                                dt.Rows(dt.Rows.IndexOf(matchingRows(0))).ItemArray = errorRow.ItemArray
                            End If
                        Else
                            Dim newRow As DataRow = dt.NewRow

                            newRow.ItemArray = errorRow.ItemArray
                            dt.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    If reReadRows.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, reReadRows.ToArray)}", False)
                    End If

                    ' The error button is shown only if at least one error row landed in the grid.
                    ' For example, 3 error rows with 3 unmatched gives an invisible button, and 3
                    ' with 1 unmatched leaves it enabled.
                    If f.Grid.ErrorData.Rows.Count > reReadRows.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.SetDesignPermissionType(PermissionType.Enabled)
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.SetDesignPermissionType(PermissionType.Invisible)
                    End If

                    ' While failed rows are on screen, inserting and reordering are blocked, and
                    ' the grid stays dirty so the next save retries those rows.
                    f.Grid.IsInsertable = False

                    Fields.Grid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.SetModalPermissionType(PermissionType.Disabled)
                    Fields.Grid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.SetModalPermissionType(PermissionType.Disabled)

                    f.Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.SetDesignPermissionType(PermissionType.Invisible)
                    f.Grid.IsInsertable = True

                    Fields.Grid_Columns.COLUMN_SORTORDERUPBUTTON.ControlPermissions.SetModalPermissionType(PermissionType.Enabled)
                    Fields.Grid_Columns.COLUMN_SORTORDERDOWNBUTTON.ControlPermissions.SetModalPermissionType(PermissionType.Enabled)

                    f.Grid.IsDirty = False
                End If

                ' And we don't want an Error Table in the Grid.
                f.Grid.ErrorData = Nothing

                f.Grid.RefreshGrid(dt, Nothing)

                ' Apply the Permissions.
                f.Grid.ApplyPermissions()
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Both catch branches set the abort state, so any failure during refresh ends in
                ' the critical-error handling.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ' <summary>
        ' Refresh the grid collections
        ' </summary>
        Private Sub RefreshGridCombos_Grid()
            Dim f As Fields = _cfg.Fields

            ' *
            ' * Get and process the data.
            ' *

            ' Remember - In this sub we cannot simply clear the combo collection... we have to rebind them because the data may have been refreshed.
            Grid_DATA.QuestionID_CACHEITEM = RENNONOR.DataLayer.QuestionSet.Get()

            ' The result of the data operation is checked here.
            If Not Grid_DATA.QuestionID_CACHEITEM.Success Then
                ' Throw an Exception with the Result object.
                Throw New ScreenDataException(Grid_DATA.QuestionID_CACHEITEM)
            End If

            f.Grid.SetComboData(Fields.Grid_Columns.QuestionID, Grid_DATA.QuestionID_CACHEITEM?.Data)
        End Sub

        ' <summary>
        ' Refresh the filter panel collections.
        ' </summary>
        Public Sub RefreshMainFilters()
            Dim f As Fields = _cfg.Fields

            ' Events are suppressed while the filter combo is cleared and rebound, so changing its
            ' value does not fire selection handlers partway through.
            WFSV.IsSuppressEvents = True

            ' The previous selection is cleared only on the first load, and a refresh after that
            ' keeps the chosen question.
            If Not _cfg.IsInitialised Then
                ' Clear up any Selected Value just in case it's retained between different record collection circumstances..
                f.QuestionIDFilterComboBox.SelectedValue = Nothing
            End If

            ' *
            ' * Get and process the data.
            ' *

            ' Remember - In this sub we cannot simply clear the combo collection... we have to rebind them because the data may have been refreshed.
            FILTER_PANEL_DATA.QuestionID_CACHEITEM = RENNONOR.DataLayer.QuestionSet.Get()

            ' The result of the data operation is checked here.
            If Not FILTER_PANEL_DATA.QuestionID_CACHEITEM.Success Then
                ' Throw an Exception with the Result object.
                Throw New ScreenDataException(FILTER_PANEL_DATA.QuestionID_CACHEITEM)
            End If

            f.QuestionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.QuestionID_CACHEITEM.Data, Common.DAL.Silos.QuestionSet.Fields.QUESTIONID, Common.DAL.Silos.QuestionSet.Fields.QUESTIONTEXT)

            WFSV.IsSuppressEvents = False

            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If
        End Sub

        ' <summary>
        ' Validate the Selections.
        ' </summary>
        ' <returns>True if everything is valid.</returns>
        Public Function Filters_IsValid() As Boolean
            Dim f As Fields = _cfg.Fields

            Return True
        End Function

        ' <summary>
        ' Save the selected Grid row data.
        ' </summary>
        ' <returns>True if successful.</returns>
        Public Function Grid_Save() As Boolean
            Dim f As Fields = _cfg.Fields

            ' Saves are only done if the data has changed.
            If f.Grid.IsDirty Then
                ' Reset the counts to log Processing IDs, Errors and Successes.
                f.Grid.ResetCounts()

                ' Handle Deleted rows first.
                For Each deletedRow As DataRow In (From row As DataRow In f.Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select row)
                    ' Deleted rows are processed first. The changed-row loop below leaves out
                    ' deleted rows, so a row that is both edited and deleted is only deleted.
                    Dim result As ProcResult = RENNONOR.DataLayer.WinScreen.Delete(deletedRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.WinScreen.Fields.WINSCREENID))

                    If Not result.Success Then
                        ' Validation failures are not logged, but every failure still gets its
                        ' error text and flag on the row.
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

                        deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        If f.Grid.ErrorData Is Nothing Then
                            ' Clone copies only the table structure, including the added working
                            ' columns. The error table is created on the first failure, and
                            ' ImportRow then adds each failed row to it.
                            f.Grid.ErrorData = f.Grid.Data.Clone
                        End If

                        f.Grid.ErrorData.ImportRow(deletedRow)
                        ' Each processed row counts once as a success or an error, so the two
                        ' counts add up to the number of deleted rows plus changed, non-deleted
                        ' rows.
                        f.Grid.ErrorCount += 1
                    Else
                        f.Grid.SuccessCount += 1
                    End If
                Next

                ' Now the Changed rows that aren't Deleted rows.
                For Each changedRow As DataRow In (From row As DataRow In f.Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select row)
                    Dim result As ProcResult = RENNONOR.DataLayer.WinScreen.Save(changedRow.Field(Of String)(TELRAREL.Common.DAL.Silos.WinScreen.Fields.CAPTION), changedRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.WinScreen.Fields.QUESTIONID), changedRow.Field(Of String)(TELRAREL.Common.DAL.Silos.WinScreen.Fields.SCREENNAME), changedRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.WinScreen.Fields.SORTORDER), changedRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.WinScreen.Fields.WINSCREENID))

                    If Not result.Success Then
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

                        changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        If f.Grid.ErrorData Is Nothing Then
                            f.Grid.ErrorData = f.Grid.Data.Clone
                        End If

                        f.Grid.ErrorData.ImportRow(changedRow)
                        f.Grid.ErrorCount += 1
                    Else
                        f.Grid.SuccessCount += 1
                    End If
                Next
            End If

            ' When the grid is not dirty, no save is attempted and the counts are not reset before
            ' the result is returned.
            Return f.Grid.IsSuccess
        End Function
    End Class
#End Region

End Namespace
