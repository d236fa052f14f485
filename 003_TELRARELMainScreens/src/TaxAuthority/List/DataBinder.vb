' Loads tax authority rows from the data layer into the screen's grid, adds bookkeeping columns to
' them, and writes the grid's pending deletions and edits back. Refresh_Grid and Grid_Save share
' state through the grid's ErrorData table. Grid_Save copies every row whose delete or save failed
' into it, and the next Refresh_Grid lays those rows over the freshly loaded data and then clears
' it. RefreshMainFilters sets the default of the active-only checkbox, and Refresh_Grid passes
' that value to the data layer, so the default reaches the first load only if RefreshMainFilters
' runs first.
Imports System.Data.SqlClient
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Validation
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Controls.Base
Imports TELRAREL.Common.Settings
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Settings


Namespace TaxAuthority.List



    ''' <summary>
    ''' Binds the tax authoritie grid: it loads the combo lists and rows, puts back rows that failed on
    ''' the last save, and saves deletions and then edits.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' Screen configuration that gives access to Fields, the spawn parameters and the
        ''' abort-and-close state.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Fetches rows filtered by the active-only checkbox, keeps the result in
        ''' Grid_DATA.CacheItem and binds it to the grid. Any failure is recorded on the
        ''' configuration and ends in the screen's critical error handler.
        ''' </summary>
        Sub Refresh_Grid()

            Dim f As Fields = _cfg.Fields

            Try
                Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxAuthority.Get(f.IsActiveFilterCheckBox.IsChecked)
                If Not Grid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(Grid_DATA.CacheItem, False)
                End If
                f.Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled
                Dim table As DataTable = Grid_DATA.CacheItem.Data

                ' These columns are named after the Grid_Columns bookkeeping columns, and every
                ' loaded row starts as valid, not deleted, unchanged and without error. Grid_Save
                ' later picks rows by the deleted and changed flags.
                table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' ErrorData is set only by a Grid_Save that had failures, so this branch replays
                ' those failed rows.
                If f.Grid.ErrorData IsNot Nothing Then
                    Dim missingGridErrorDataIDs = New List(Of String)
                    For Each errorDataRow As DataRow In f.Grid.ErrorData.Rows

                        Dim rowID = errorDataRow.Field(Of Nullable(Of Int32))(Fields.Grid_Columns.TaxAuthorityID.ColumnName)
                        ' A row with no TaxAuthorityID was never stored, so it can only be a failed
                        ' insert.
                        If rowID.HasValue Then
                            ' A null ID in a loaded row makes the nullable comparison Nothing,
                            ' which the Where treats as no match.
                            Dim gridRow = From row In table.Rows Where row.Field(Of Nullable(Of Int32))(Fields.Grid_Columns.TaxAuthorityID.ColumnName) = rowID Select row
                            If Not gridRow.Any Then
                                Dim errorMessage As String = errorDataRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' The message box shows only the part of the stored error text
                                ' from the first "*" onward.
                                Dim modalMessage As String = errorMessage.Substring(errorMessage.IndexOf("*"c)) & vbNewLine
                                missingGridErrorDataIDs.Add($"{Fields.Grid_Columns.TaxAuthorityID.ColumnName}: {rowID}{vbNewLine}{modalMessage}")
                            Else
                                ' The whole loaded row is replaced with the failed row's values,
                                ' so the user sees their unsaved edit with its error flag and text
                                ' instead of the stored values.
                                table.Rows(table.Rows.IndexOf(gridRow(0))).ItemArray = errorDataRow.ItemArray
                            End If
                        Else
                            ' This is a failed insert
                            Dim emptyRow As DataRow = table.NewRow
                            emptyRow.ItemArray = errorDataRow.ItemArray
                            ' Each failed insert goes in at index 0, so these rows sit at the top
                            ' of the grid in reverse order of ErrorData.
                            table.Rows.InsertAt(emptyRow, 0)
                        End If
                    Next

                    If missingGridErrorDataIDs.Count > 0 Then
                        MessageBoxHelper.ShowOK(
                            $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, missingGridErrorDataIDs.ToArray())}")
                    End If

                    ' The error button is shown when at least one failed row found a place on the
                    ' grid. For example, 3 error rows with 1 missing gives 3 > 1 and Visible,
                    ' while 2 rows with both missing gives 2 > 2 and Hidden.
                    If f.Grid.ErrorData.Rows.Count > missingGridErrorDataIDs.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Visible
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    End If
                    ' While failed rows are shown, the grid takes no new rows and stays dirty, so
                    ' the next save sends them again.
                    f.Grid.IsInsertable = False
                    f.Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    f.Grid.IsInsertable = True
                    f.Grid.IsDirty = False
                End If
                ' ErrorData is cleared once it has been replayed, so a later refresh without a
                ' failed save shows only the stored data.
                f.Grid.ErrorData = Nothing

                f.Grid.RefreshGrid(table)
                ' Applies the Enabled runtime permission that was set before the table was bound.
                f.Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' This also runs on success, so an abort flag already set on the configuration
                ' leads to the critical error as well.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Sets the default of the active-only checkbox before the screen is initialised and then
        ''' shows or hides the Filter button.
        ''' </summary>
        Sub RefreshMainFilters()

            Dim f As Fields = _cfg.Fields

            ' Events are suppressed only while the defaults are written.
            WFSV.IsSuppressEvents = True

            ' Together with the next line, this leaves the box checked on first load when the
            ' screen was opened without a spawn call value, and unchecked when it was opened with
            ' one.
            If Not _cfg.IsInitialised Then f.IsActiveFilterCheckBox.IsChecked = False
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then f.IsActiveFilterCheckBox.IsChecked = True

            WFSV.IsSuppressEvents = False

            ' Filters_IsValid returns True as written, so this branch sets the Filter button to
            ' Enabled.
            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
            End If

        End Sub

        Function Filters_IsValid() As Boolean
            With _cfg.Fields

                Return True
            End With
        End Function

        ''' <summary>
        ''' Runs deletions first and then saves. The grid's counts are reset first, so ErrorCount
        ''' and SuccessCount cover this save only. A grid that is not dirty makes no data layer
        ''' call.
        ''' </summary>
        Function Grid_Save() As Boolean

            With _cfg.Fields

                If .Grid.IsDirty Then
                    .Grid.ResetCounts()
                    For Each deletedRow In (From row In .Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = True Select row)

                        ' The ID is read by the DAL field name, which is the same name the grid's
                        ' key column is built with in Fields.
                        Dim result As ProcResult = RENNONOR.DataLayer.TaxAuthority.Delete(deletedRow.Field(Of Int32?)(TELRAREL.Common.DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYID))

                        If Not result.Success Then
                            ' Validation failures are only shown on the row; other failures are
                            ' also logged.
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' Clone copies the schema only, so ErrorData starts empty but has the
                            ' grid's columns, the bookkeeping columns included.
                            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                            .Grid.ErrorData.ImportRow(deletedRow)
                            .Grid.ErrorCount += 1
                        Else
                            .Grid.SuccessCount += 1
                        End If
                    Next

                    ' A row that is both changed and deleted was handled by the delete loop and is
                    ' skipped here. A null deleted flag compares to Nothing and also leaves the
                    ' row out.
                    For Each changedRow In (From row In .Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False Select row)

                        ' New rows pass a null TaxAuthorityID, and a null active flag is sent as
                        ' False.
                        Dim result As ProcResult = RENNONOR.DataLayer.TaxAuthority.Save(
                            changedRow.Field(Of Boolean?)(TELRAREL.Common.DAL.Silos.TaxAuthority.Fields.ISACTIVE).GetValueOrDefault(),
                            changedRow.Field(Of Int32?)(TELRAREL.Common.DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYID),
                            changedRow.Field(Of String)(TELRAREL.Common.DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYNAME))

                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                            changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                            .Grid.ErrorData.ImportRow(changedRow)
                            .Grid.ErrorCount += 1
                        Else
                            .Grid.SuccessCount += 1
                        End If
                    Next
                End If

                Return .Grid.IsSuccess

            End With

        End Function


    End Class


End Namespace
