Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports System.Linq
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Screens

Namespace ExchangeRate.List

''' <summary>
''' Event handlers and validation for the exchange rate list screen. Shared state and controls live
''' on the Configuration passed in.
''' </summary>
Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    Public Sub EDITEXCELIMPORT_EXCHANGERATEBUTTON_Click(sender As Object, e As EventArgs)

        Dim screenFields As Fields = _cfg.Fields

        'Open a dialogue.
        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.ExcelImport_ExchangeRate.Editor.Configuration), New Screens.ExcelImport_ExchangeRate.Editor.SpawnParameters())

        ' The custom post-navigation method runs only when the dialog was not cancelled. Its
        ' exceptions are logged and the handler returns without rethrowing.
        If result.Result <> DialogResult.Cancel Then
            Try

                _cfg.CustomMethodResult = _cfg.CustomMethods.EDITEXCELIMPORT_EXCHANGERATEBUTTON_PostNav(sender, e, result.Fields)

                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

            Catch ex As Exception

                MainForm.LogCustomMethodException(ex)
                Return

            End Try

        End If

        'If the dialog is cancelled by the user, return to the first filter.
        If result.Result = DialogResult.Cancel Then

            _cfg.SelectFirstFilter()

        End If

    End Sub

    Public Sub VIEWEXCHANGERATEIMPORTBUTTON_Click(sender As Object, e As EventArgs)

        Dim screenFields As Fields = _cfg.Fields

        'PREPARES A NEW SCREEN DISPLAY
        App.MainForm.OpenScreen(GetType(Screens.ExchangeRateImport.Details.Configuration), New Screens.ExchangeRateImport.Details.SpawnParameters(), False)

    End Sub

    Public Sub KeyDown(e As KeyEventArgs)

        Try

            With _cfg

                If e.KeyCode = Keys.F12 Then

                    If .Fields.Tabs.SelectedTab = "Grid" Then

                        _cfg.Fields.GridSaveButton.Select()

                    End If

                    Return
                End If

                ' Alt+S and Alt+C also run the click handlers, but only when the button is Allowed
                ' and the Grid tab is selected. F12 and F11 only move focus to the buttons.
                If e.Alt And e.KeyCode = Keys.S Then

                    If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed AndAlso .Fields.Tabs.SelectedTab = "Grid" Then

                        .Fields.GridSaveButton.Select()
                        'Press the button only if the onscreen button press works.
                        .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)

                    End If

                    Return
                End If

                If e.KeyCode = Keys.F11 Then

                    If .Fields.Tabs.SelectedTab = "Grid" Then

                        _cfg.Fields.GridCancelButton.Select()

                    End If

                    Return
                End If

                If e.Alt And e.KeyCode = Keys.C Then

                    If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed AndAlso .Fields.Tabs.SelectedTab = "Grid" Then

                        .Fields.GridCancelButton.Select()
                        'Press the button only if the onscreen button press works.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)

                    End If

                    Return
                End If

                If e.KeyCode = Keys.F4 Then

                    ' A filter column width of 0 means the panel is collapsed, so F4 highlights
                    ' the Expand button; otherwise it highlights Collapse.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If

                    Return
                End If

                If e.Alt And e.KeyCode = Keys.F Then

                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then

                        .Fields.FilterPanelFilterButton.Select()
                        'Press the button only if the onscreen button press works.
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)

                    End If

                    Return
                End If

                If e.Alt And e.KeyCode = Keys.L Then

                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then

                        .Fields.FilterPanelClearButton.Select()
                        'Press the button only if the onscreen button press works.
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)

                    End If

                    Return
                End If

            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)
            Return

        Finally

            ' Both catch blocks return, but Finally still runs, so an abort set in either catch
            ' closes the screen.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

        ' The grid is initialised lazily, the first time its tab is refreshed.
        If _cfg.Fields.Grid.IsInitialised = False Then _cfg.Fields.Grid.Initialise()

        ' Data is re-fetched on first load, when the grid is dirty, or when the cached data is no
        ' longer valid. Otherwise the grid keeps its current rows.
        If _cfg.IsInitialised = False OrElse _cfg.Fields.Grid.IsDirty OrElse Grid_DATA.IsValid() = False Then

            _cfg.DataBinder.Refresh_Grid()

            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Allowed

        End If

    End Sub

    Public Sub Grid_GridChanged(sender As Object, row As GridRow)

        'Any logic that should revalidate the entire grid should be placed here.
        'E.g. a change in cell X, effects the validation of all related records on the grid.
        'To ensure the updated field values take effect on all rows, the last updated cell also needs to be set to "IsValidated == False"
        'We need to "trigger the validation for ALL related rows" in this code.

        If row IsNot Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)

        'Continue normal Grid_GridChanged
        Grid_RefreshControlPermissions(UserInteractionType.OnRowChanged, _cfg.Fields.Grid.Name)

    End Sub

    Public Sub Grid_CellValueChanged(sender As Object, column As GridColumn, row As GridRow)

        Dim screenFields As Fields = _cfg.Fields

        ' Validity and permissions are updated before the custom method runs. A
        ' ScreenDataException thrown here is caught below and logged like any other exception, so
        ' the screen stays open.
        Grid_GridChanged(sender, row)

        Try

            _cfg.CustomMethodResult = _cfg.CustomMethods.Grid_CellValueChanged(sender, column, row)

            If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)

            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

        Catch ex As Exception

            MainForm.LogCustomMethodException(ex)

        End Try

    End Sub

    Public Sub Grid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)

        With _cfg.Fields

            'When adding a new row (ie when ExchangeRateID = Nothing and FilterExchangeRateSourceID = Nothing) 
            'then set the default value for the Filters
            If row.Value(Fields.Grid_Columns.ExchangeRateID) Is Nothing AndAlso row.Value(Fields.Grid_Columns.FilterExchangeRateSourceID) Is Nothing Then
                row.Value(Fields.Grid_Columns.FilterExchangeRateSourceID) = .FilterExchangeRateSourceIDFilterComboBox.SelectedValue
            End If

            If row.Value(Fields.Grid_Columns.ExchangeRateID) Is Nothing AndAlso row.Value(Fields.Grid_Columns.LastUpdatedDateFrom) Is Nothing Then
                row.Value(Fields.Grid_Columns.LastUpdatedDateFrom) = .LastUpdatedDateFromFilterDatePicker.Value
            End If

        End With

    End Sub

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

        With _cfg.Fields

            Select Case buttonName

                Case "GRID_DELETEBUTTON"

                    ' A row that was not added in this session and has no ExchangeRateID cannot be
                    ' deleted.
                    If .Grid.CurrentRow.IsAdded = False AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.ExchangeRateID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                        Exit Sub
                    End If

                    ' Rows without an ID, whether Nothing or DBNull, were never saved and are
                    ' removed outright. Saved rows only have COLUMN_ISDELETED toggled, so a second
                    ' click restores them.
                    If .Grid.CurrentRow.Value(Fields.Grid_Columns.ExchangeRateID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.ExchangeRateID) Is DBNull.Value Then

                        .Grid.DeleteCurrentRow()

                    Else

                        .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)

                    End If
                    .Grid.RepaintCurrentRow()
                    ' Marking the grid dirty and rerunning Grid_GridChanged recomputes the row's
                    ' validity and the Save and Cancel permissions after the delete.
                    .Grid.IsDirty = True

                    'Continue normal Grid_GridChanged
                    Grid_GridChanged(.Grid, .Grid.CurrentRow)

            End Select

        End With

    End Sub

    Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)

        Dim screenFields As Fields = _cfg.Fields

        ' The error text is shown only for rows whose error flag is set. Empty text falls back to
        ' a generic message.
        If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
            If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT))
            Else
                MessageBoxHelper.ShowOK("The error message could not be retrieved")
            End If
        End If

    End Sub

    Public Sub FilterButton_Click(sender As Object, e As EventArgs)

        Dim screenFields As Fields = _cfg.Fields

        'Remove the cache item from the DataProvider.
        Grid_DATA.CacheItem = Nothing

        _cfg.IsFilterButtonClicked = True

        'Apply any control restrictions.
        _cfg.Refresh()


    End Sub

    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

        Dim screenFields As Fields = _cfg.Fields

        'Remove the cache item for the FilterData.
        Grid_DATA.CacheItem = Nothing

        'Clear previous spawn parameters.
        _cfg.SpawnParameters = New SpawnParameters()

        screenFields.CurrencyIDFilterComboBox.SelectedValue = Nothing

        screenFields.CalendarYearFilterComboBox.SelectedValue = Nothing

        screenFields.FilterExchangeRateSourceIDFilterComboBox.SelectedValue = Nothing

        screenFields.LastUpdatedDateFromFilterDatePicker.Value = Nothing

        'Reset the Grid Rows Restricted to the Filter Criteria
        _cfg.IsFilterButtonClicked = False

        'Apply any control restrictions.
        _cfg.Refresh()


    End Sub

    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

        'When collapsing the panel, set the link to the currently shown content/grid.
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

        'Set focus on the first control in the content panel.
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls.Item(0), True)

    End Sub

    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

        'When expanding the panel, set the link back to the first view (grid).
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

        'Set focus on the first filter.
        _cfg.SelectFirstFilter()

    End Sub

    Public Sub CurrencyIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            Dim screenFields As Fields = _cfg.Fields


            ' The Filter button stays disabled while the filter values are invalid.
            If _cfg.DataBinder.Filters_IsValid() Then
                screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
            Else
                screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            'Remove any cached data as data requires a re-fetch when each filter value is changed.
            Grid_DATA.CacheItem = Nothing

            ' Before the screen is initialised, filter values can change without hiding the
            ' content. After that, any filter change hides the grid and clears
            ' IsFilterButtonClicked until the filter is applied again, so results never show under
            ' filter values they were not fetched with.
            If _cfg.IsInitialised Then

                _cfg.IsFilterButtonClicked = False

                'Hide the content until the filter is applied again.
                _cfg.SetContentPanelVisibility(False)

            End If

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)
            Return

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    Public Sub CalendarYearFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            Dim screenFields As Fields = _cfg.Fields


            If _cfg.DataBinder.Filters_IsValid() Then
                screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
            Else
                screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' The selected year is also handed to FilterAutoPopulateHelper.CalendarYear, in
            ' addition to the usual filter handling.
            FilterAutoPopulateHelper.CalendarYear = screenFields.CalendarYearFilterComboBox.SelectedValue


            'Remove any cached data as data requires a re-fetch when each filter value is changed.
            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then

                _cfg.IsFilterButtonClicked = False

                'Hide the content until the filter is applied again.
                _cfg.SetContentPanelVisibility(False)

            End If

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)
            Return

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    Public Sub FilterExchangeRateSourceIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            Dim screenFields As Fields = _cfg.Fields


            If _cfg.DataBinder.Filters_IsValid() Then
                screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
            Else
                screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            'Remove any cached data as data requires a re-fetch when each filter value is changed.
            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then

                _cfg.IsFilterButtonClicked = False

                'Hide the content until the filter is applied again.
                _cfg.SetContentPanelVisibility(False)

            End If

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)
            Return

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    Public Sub LastUpdatedDateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

        Try

            Dim screenFields As Fields = _cfg.Fields


            If _cfg.DataBinder.Filters_IsValid() Then
                screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
            Else
                screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            'Remove any cached data as data requires a re-fetch when each filter value is changed.
            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then

                _cfg.IsFilterButtonClicked = False

                'Hide the content until the filter is applied again.
                _cfg.SetContentPanelVisibility(False)

            End If

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)
            Return

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    Public Sub LastUpdatedDateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)

        With _cfg.Fields

            If .LastUpdatedDateFromFilterDatePicker.Value.HasValue Then

                If .LastUpdatedDateFromFilterDatePicker.Value.Value < .LastUpdatedDateFromFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK($"'Last Updated Date From' cannot be before {.LastUpdatedDateFromFilterDatePicker.MinValue:dd/MM/yyyy}")
                    .LastUpdatedDateFromFilterDatePicker.Value = Nothing
                End If

            End If

            ' HasValue is checked again because the minimum check above may already have cleared
            ' the value. A date outside MinValue..MaxValue is reported and then cleared, never
            ' clamped.
            If .LastUpdatedDateFromFilterDatePicker.Value.HasValue Then

                If .LastUpdatedDateFromFilterDatePicker.Value.Value > .LastUpdatedDateFromFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK($"'Last Updated Date From' cannot be after {.LastUpdatedDateFromFilterDatePicker.MaxValue:dd/MM/yyyy}")
                    .LastUpdatedDateFromFilterDatePicker.Value = Nothing
                End If

            End If

        End With

    End Sub

    Private _isInModalView As Boolean

    ''' <summary>
    ''' Modal view means the screen holds unsaved edits, either in the data binder or in the grid.
    ''' The block below runs only when that flag changes, so menus, other windows, filters and
    ''' import buttons are locked or released once per transition.
    ''' </summary>
    Public Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        With _cfg.Fields

            Dim modalInactiveControlPermissionType As PermissionType
            Dim modalActiveControlPermissionType As PermissionType

            Dim isModalView = _cfg.DataBinder.IsDirty

            If _cfg.Fields.Grid.IsDirty Then isModalView = True

            Dim gridIsValid As Boolean = True
            If Grid_IsValid() = False Then gridIsValid = False

            '_isInModalView is used to prevent this code constantly being called when the condition is altered.
            ' (Once per state change should be enough.)
            If isModalView <> _isInModalView Then

                _isInModalView = isModalView

                App.MainForm.IsModal = isModalView

                If isModalView Then

                    modalInactiveControlPermissionType = PermissionType.Restricted
                    modalActiveControlPermissionType = PermissionType.Disabled

                Else

                    modalInactiveControlPermissionType = PermissionType.Allowed
                    modalActiveControlPermissionType = PermissionType.Allowed

                End If

                App.MainForm.SetNonActiveWindows(modalInactiveControlPermissionType)

                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalInactiveControlPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalInactiveControlPermissionType

                .CurrencyIDFilterComboBox.ControlPermissions.ModalPermissionType = modalInactiveControlPermissionType

                .CalendarYearFilterComboBox.ControlPermissions.ModalPermissionType = modalInactiveControlPermissionType

                .FilterExchangeRateSourceIDFilterComboBox.ControlPermissions.ModalPermissionType = modalInactiveControlPermissionType

                .LastUpdatedDateFromFilterDatePicker.ControlPermissions.ModalPermissionType = modalInactiveControlPermissionType

                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = modalActiveControlPermissionType

                .FilterPanelClearButton.ControlPermissions.ModalPermissionType = modalActiveControlPermissionType

                .EditExcelImport_ExchangeRateButton.ControlPermissions.ModalPermissionType = modalActiveControlPermissionType

                .ViewExchangeRateImportButton.ControlPermissions.ModalPermissionType = modalActiveControlPermissionType

                ' The grid's own modal permission is only set for mouse hover or keyboard
                ' interaction. A row change leaves it as it was.
                If userInteractionType <> UserInteractionType.OnRowChanged Then

                    If userInteractionType = UserInteractionType.MouseHover Then

                        .Grid.ControlPermissions.ModalPermissionType = modalInactiveControlPermissionType

                    ElseIf userInteractionType = UserInteractionType.Keyboard Then
                        .Grid.ControlPermissions.ModalPermissionType = modalInactiveControlPermissionType
                    End If

                End If

            End If

            'The buttons can be based on dirty data. As dirty grid data is needed, allow these to be processed subsequently.
            If isModalView AndAlso gridIsValid = True Then
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
            Else
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            If isModalView Then
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
            Else
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            'Apply the current state to the Grid-AddButton & Grid-DeleteButton
            _cfg.Fields.Grid.ApplyPermissionType()

        End With

    End Sub

    Public Function Grid_IsValid() As Boolean

        With _cfg.Fields

            ' A disabled grid, or one with no data, always reports valid, so it never blocks Save.
            If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .Grid.Data Is Nothing Then Return True

            ' The scan reads the stored COLUMN_ISVALID flag. Only rows whose flag is exactly False
            ' count as errors, so a row with no flag yet is not counted.
            Dim hasError = (From row As DataRow In .Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName) = False).Any()

            Dim currentRow As GridRow = _cfg.Fields.Grid.CurrentRow(True)

            ' The stored flag on the current row may lag behind the cell still being edited. So
            ' when nothing else is in error, the current row is validated directly, and a dirty
            ' grid cannot be saved with a bad last cell.
            If hasError = False AndAlso .Grid.IsDirty AndAlso currentRow IsNot Nothing Then

                'CHECK IF THE CURRENT DATA ROW (ie CURRENTROW_ROW) IS DIRTY
                'Current row needs to pass validation, can't last cell has error and be SAVED.

                Return Grid_RowIsValid(currentRow) 'This calls the row itself and checks its validity

            Else

                Return Not hasError

            End If

        End With

    End Function

    Public Function Grid_RowIsValid(row As GridRow) As Boolean

        Dim screenFields As Fields = _cfg.Fields

        If row Is Nothing Then

            'Can't be valid if doesn't exist.
            Return False

        ElseIf CType(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED), Boolean) Then

            'If the row is marked for deletion, mark as valid.
            Return True

        ElseIf row.ValidationValue(Fields.Grid_Columns.CurrencyID) Is Nothing Then
            Return False

        ElseIf row.ValidationValue(Fields.Grid_Columns.CalendarYear) Is Nothing Then
            Return False

        ElseIf row.ValidationValue(Fields.Grid_Columns.ExchangeRate) Is Nothing Then
            Return False

        ElseIf row.ValidationValue(Fields.Grid_Columns.ExchangeRateSourceID) Is Nothing Then
            Return False

        ElseIf row.ValidationValue(Fields.Grid_Columns.TreasuryExchangeRate) Is Nothing Then
            Return False

        ElseIf row.ValidationValue(Fields.Grid_Columns.TreasuryExchangeRateSourceID) Is Nothing Then
            Return False

            'Exchange rate cannot be less than zero.
        ElseIf row.ValidationValue(Fields.Grid_Columns.ExchangeRate) < 0 Then
            Return False

            'Treasury exchange rate cannot be less than zero.
        ElseIf row.ValidationValue(Fields.Grid_Columns.TreasuryExchangeRate) < 0 Then
            Return False

        Else
            Return True
        End If

    End Function

    Protected Function GetState() As State

        Dim screenFields As Fields = _cfg.Fields

        Return New State(ExactMatch(screenFields.HasExchangeRateImport, True),
                         ExactMatch(screenFields.HasExchangeRateImport, False))
    End Function

    Public Sub RefreshState()

        Try

            Dim screenFields As Fields = _cfg.Fields

            _currentState = GetState()

            'RESET THE CONTROL PERMISSIONS TO ACTIVE
            screenFields.GridTab.ControlPermissions.ResetState()


            screenFields.EditExcelImport_ExchangeRateButton.ControlPermissions.ResetState()


            screenFields.ViewExchangeRateImportButton.ControlPermissions.ResetState()


            If _currentState.HasExchangeRateImport Then screenFields.EditExcelImport_ExchangeRateButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

            If _currentState.HasNoExchangeRateImport Then screenFields.ViewExchangeRateImportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled


            'APPLY ANY STATE CHANGES TO CONTROL PERMISSIONS
            screenFields.EditExcelImport_ExchangeRateButton.ControlPermissions.ApplyPermissionType()


            screenFields.ViewExchangeRateImportButton.ControlPermissions.ApplyPermissionType()


            'APPLY THE CONTROL PERMISSIONS TO UNDERLYING CONTROLS
            screenFields.GridTab.ControlPermissions.ApplyPermissionType()


        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)
            Return

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)

        Dim isBindingValid = True
        Dim isSaveSuccessful = True
        Dim HasPartialSuccess = False

        With _cfg.Fields

            'if the filter panel has not been invalidated already, go ahead and do the validation
            'MODAL VALIDATION ON GRIDSAVE CLICK
            If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then

                'Check the Grid here to make sure we are NOT marked invalid.
                If isBindingValid Then

                    If isSaveSuccessful Then isSaveSuccessful = _cfg.DataBinder.Grid_Save()

                    HasPartialSuccess = .Grid.IsPartialSuccess

                    'Set the error message.
                    If .Grid.HasError Then
                        ' The message uses the failed row count. For example, 3 errors gives "3
                        ' record(s) could not be saved...".
                        .Grid.SaveErrorMessage = $"{.Grid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                    Else
                        .Grid.SaveErrorMessage = Nothing
                    End If

                End If

                'On success re-fetch everything, otherwise re-fetch the Grid and show the save errors.

                If isBindingValid And isSaveSuccessful Then

                    'On success, do all fetching again immediately.
                    _cfg.Refresh()

                ElseIf isBindingValid Then

                    _cfg.DataBinder.Refresh_Grid()

                    If .Grid.HasError Then
                        MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
                    End If

                End If

            End If

        End With

    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            'On reset, do all fetching again immediately.
            _cfg.Refresh()

        End With

    End Sub

    Friend Sub Grid_Leave(sender As Object, e As EventArgs)

        With _cfg.Fields

            'Simply do basic validation on leaving the grid in the first instance. 
            If Grid_IsValid() = False AndAlso .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow Then

                'On introduction of formal validation, delete the current row.
                .Grid.DeleteCurrentRow()

            End If

        End With

    End Sub

End Class

End Namespace
