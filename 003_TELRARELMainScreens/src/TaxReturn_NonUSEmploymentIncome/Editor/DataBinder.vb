' Loads one tax return's non-US employment data into shared screen holders (SCREENDATA, Grid_DATA,
' TAB_MAIN_FILTER_DATA) and copies its values into the configuration's fields. RefreshControls
' resets fields on first load, takes the return ID from the spawn parameters, loads the return row
' and reads three flags from it. RefreshTabFilters_MainTab fills the employer filter combo.
' Refresh_Grid reads that combo's selected value with the return ID, so its rows depend on the
' filter having been filled first. Load failures in the filter and grid routines go to
' SetAbortAndClose and then MainForm.ScreenCriticalError, and WFSV.IsSuppressEvents is raised
' while controls are being loaded.
Imports RalnoRo.Common_Base.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids.Helpers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Flags
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main.Screens.TaxReturn_NonUSEmploymentIncome.Editor.Fields
Imports TELRAREL.Main.Screens.TaxReturn_NonUSEmploymentIncome.Editor.Fields.Grid_Columns
Namespace TaxReturn_NonUSEmploymentIncome.Editor


Public Class DataBinder

    ''' <summary>
    ''' Shared screen configuration that holds the bound fields, the initialised state, the spawn
    ''' parameters and the abort-and-close state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared on construction and again at the end of each successful RefreshControls.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    ''' <summary>
    ''' Throws ScreenDataException when the fetch fails, returns other than one row, or the row's
    ''' TaxReturnID is null; it has no handler, so these reach the caller.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields

            If .TaxReturnID IsNot Nothing Then

                Dim l_CACHEITEM = RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.Get(.TaxReturnID, Nothing)

                If Not l_CACHEITEM.Success Then Throw New Structures.ScreenDataException(l_CACHEITEM, False, False)
                ' The True argument marks the not-single-row case, unlike the plain failure on the
                ' line above.
                If Not l_CACHEITEM.IsSingleRow Then Throw New Structures.ScreenDataException(l_CACHEITEM, True, False)

                Dim l_TaxReturnID As Integer? = l_CACHEITEM.Data.Rows(0).Field(Of Integer?)(Common.DAL.Silos.TaxReturn_NonUSEmploymentIncome.Fields.TAXRETURNID)
                If l_TaxReturnID Is Nothing Then Throw New Structures.ScreenDataException($"An error occurred while filtering results for 'Main_TaxEmployerIDFilterComboBox': 'TaxReturnID' is NULL", False, True, Nothing, l_CACHEITEM.ParameterText)

                SCREENDATA.CacheItem = l_CACHEITEM
            Else
                ' With no return ID the cache is cleared, and RefreshControls then skips every
                ' read from it.
                SCREENDATA.CacheItem = Nothing
            End If

        End With
    End Sub

    Public Sub RefreshControls()

        With _cfg.Fields

            'suppress events while loading
            WFSV.IsSuppressEvents = True

            ' On first load the flags go back to False before the return ID comes from the spawn
            ' parameters, so a return with no ID keeps these defaults.
            If Not _cfg.IsInitialised Then
                .HasTaxEmployment = False
                .IsNotValidNationality = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            LoadScreenData()

            'check for abort flag somewhere during this procedure
            If _cfg.IsAbortAndClose Then
                ' Events are re-enabled before the early exit so that an aborted load does not
                ' leave the screen suppressing events.
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' Each flag is read only when a return ID exists; the True argument is passed through
            ' to GetSingleValue as given.
            If .TaxReturnID IsNot Nothing Then .HasTaxEmployment = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_NonUSEmploymentIncome.Fields.HASTAXEMPLOYMENT, True)
            If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_NonUSEmploymentIncome.Fields.ISNOTVALIDNATIONALITY, True)
            If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_NonUSEmploymentIncome.Fields.TAXRETURNSTATUSID_ISFINAL, True)

            WFSV.IsSuppressEvents = False
            Me.IsDirty = False

        End With

    End Sub

    Public Sub SetControlInitialValues()

        'set initial values for variable controls which do not get set in Designer and are not set from SCREENDATA
        'e.g. Text values for button controls which may change in response to state changes

    End Sub

    Public Sub Refresh_Grid()
        With _cfg.Fields
            Try
                If .TaxReturnID IsNot Nothing Then
                    ' The rows are filtered by the currently selected employer and the return ID.
                    Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxEmployment_List.Get(.Main_TaxEmployerIDFilterComboBox.SelectedValue, .TaxReturnID)
                    If Not Grid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
                    ' The added columns carry per-row grid state: new rows default to valid, not
                    ' deleted, unchanged, with no error and empty error text.
                    Dim dt = Grid_DATA.CacheItem.Data

                    'add columns
                    dt.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    dt.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    If .Grid.ErrorData IsNot Nothing Then

                        'grid error data holds grid rows which failed to save in the backend
                        're-apply the failed rows to the screen datasource: rows without a key value are added as new rows, rows with a key value replace the matching row
                        'rows whose key value can no longer be found are collected and reported to the user in one message

                        Dim l_SyncExceptions As New List(Of String)
                        ' Each failed row either replaces the loaded row with the same
                        ' TaxEmploymentID, is inserted as new when its key is null, or is reported
                        ' when its key is no longer in the data.
                        For Each l_ERROR_ROW As DataRow In .Grid.ErrorData.Rows
                            Dim l_KEYVALUE = l_ERROR_ROW.Field(Of Integer?)(TaxEmploymentID.ColumnName)
                            If l_KEYVALUE IsNot Nothing Then
                                ' Null keys in the loaded data never match, so only rows with a
                                ' real TaxEmploymentID can be replaced.
                                Dim l_REPLACEMENT_ROWS = (From row As DataRow In dt.Rows
                                                         Let fieldValue = row.Field(Of Integer?)(TaxEmploymentID.ColumnName)
                                                         Where fieldValue IsNot Nothing AndAlso
                                                          fieldValue = l_KEYVALUE
                                                         Select row).ToArray
                                ' Only the first matching row is overwritten when several share
                                ' the key.
                                If l_REPLACEMENT_ROWS.Length = 0 Then
                                    'collect exception data and skip first line of error data at '*'
                                    Dim l_ERRORTEXT = l_ERROR_ROW.Field(Of String)(COLUMN_ERRORTEXT.ColumnName)
                                    ' The message keeps the error text from its '*' onward, for
                                    ' example "Save failed*Duplicate value" adds "*Duplicate
                                    ' value" under the key line.
                                    l_SyncExceptions.Add($"{TaxEmploymentID.ColumnName}: {l_KEYVALUE}{vbNewLine}{l_ERRORTEXT.Substring(l_ERRORTEXT.IndexOf("*"c)) & vbNewLine}")
                                Else
                                    'update existing row
                                    dt.Rows(dt.Rows.IndexOf(l_REPLACEMENT_ROWS(0))).ItemArray = l_ERROR_ROW.ItemArray
                                End If
                            Else
                                'add a new replacement row
                                Dim l_NEW_ROW = dt.NewRow
                                l_NEW_ROW.ItemArray = l_ERROR_ROW.ItemArray
                                ' New error rows are inserted at index 0 so they appear at the top
                                ' of the grid.
                                dt.Rows.InsertAt(l_NEW_ROW, 0)
                            End If
                        Next
                        ' Unmatched rows are gathered into one message instead of one message per
                        ' row.
                        If l_SyncExceptions.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, l_SyncExceptions.ToArray)}", False)

                        ' Enabled when at least one error row was shown, and Disabled when none
                        ' were. For 3 error rows with 1 unmatched, 2 are shown, so the button is
                        ' Enabled.
                        If .Grid.ErrorData.Rows.Count > l_SyncExceptions.Count Then
                            COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                        Else
                            COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                        End If

                        ' Re-applied failed rows are still unsaved, so the grid is marked dirty to
                        ' keep them pending.
                        .Grid.IsDirty = True
                    Else

                        COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                        ' A clean load from the backend has nothing unsaved.
                        .Grid.IsDirty = False

                    End If

                    ' Error data is cleared after merging so a later refresh does not re-apply the
                    ' same failed rows.
                    .Grid.ErrorData = Nothing
                    .Grid.RefreshGrid(dt, Nothing)
                    .Grid.ControlPermissions.DesignPermissionType = PermissionType.Enabled

                Else
                    ' Without a return ID there is nothing to list, so the grid is disabled and no
                    ' data is loaded.
                    .Grid.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                End If

                ' Applies whichever permission was set in the branches above.
                .Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs after either handler, so any abort recorded here is reported as a critical
                ' screen error.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    '*** Main_TaxEmployerIDFilterComboBox filters
    Public Sub RefreshTabFilters_MainTab()

        Try
            With _cfg.Fields
                ' On first load the selection is cleared so that the check at the end selects the
                ' first employer.
                If Not _cfg.IsInitialised Then .Main_TaxEmployerIDFilterComboBox.SelectedValue = Nothing
                ' Employers are listed for the current return ID, so the return ID must be set
                ' before this runs.
                TAB_MAIN_FILTER_DATA.TaxEmployerID_CACHEITEM = RENNONOR.DataLayer.TaxEmployer_SimpleList.Get(Nothing, .TaxReturnID, Nothing)
                If Not TAB_MAIN_FILTER_DATA.TaxEmployerID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(TAB_MAIN_FILTER_DATA.TaxEmployerID_CACHEITEM, False, False)
                ' Events are suppressed only while the combo is initialised, so handlers do not
                ' react to the list being rebuilt.
                WFSV.IsSuppressEvents = True
                .Main_TaxEmployerIDFilterComboBox.Initialize(TAB_MAIN_FILTER_DATA.TaxEmployerID_CACHEITEM.Data, Common.DAL.Silos.TaxEmployer_SimpleList.Fields.TAXEMPLOYERID, Common.DAL.Silos.TaxEmployer_SimpleList.Fields.EMPLOYERFULLNAME)
                WFSV.IsSuppressEvents = False
                ' The first item is selected after events are re-enabled, so selection handlers do
                ' see this change.
                If .Main_TaxEmployerIDFilterComboBox.SelectedValue Is Nothing Then .Main_TaxEmployerIDFilterComboBox.SelectFirstItem()
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Returns False when no employer is selected, because the doubled negative reads as
    ''' "SelectedValue Is Nothing".
    ''' </summary>
    Public Function MainTabFilters_IsValid() As Boolean
        With _cfg.Fields
            If Not .Main_TaxEmployerIDFilterComboBox.SelectedValue IsNot Nothing Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

End Class


End Namespace
