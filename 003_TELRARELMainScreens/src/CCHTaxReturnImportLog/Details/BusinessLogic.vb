Imports TELRAREL.Common
Imports TELRAREL.Common.Interfaces
Imports TELRAREL.Common.ProcResultCodes
Imports TELRAREL.Common.Reports.CCHTaxReturnImportLog.Excel
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Framework.Constants
Imports TELRAREL.Common.Extensions
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Checkboxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Textboxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security

Imports RalnoRo.WinForms.Helpers

Namespace CCHTaxReturnImportLog.Details
    ''' <summary>
    ''' Handlers and permission logic for the import log screen: filtering, grid save and cancel,
    ''' event log access, Excel export and queueing the import job.
    ''' </summary>
    Public Class BusinessLogic

#Region "Variables"

        ''' <summary>
        ''' All fields, the data binder, custom methods and refresh calls are reached through this
        ''' configuration.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Creates a new business logic instance.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            _cfg = config

        End Sub

#End Region

#Region "Screen State"

        ''' <summary>
        ''' Gets the current screen state.
        ''' </summary>
        Friend ReadOnly Property CurrentState() As State
            Get
                ' Holds the value from the last RefreshState call and is Nothing until that first
                ' runs.
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' Current screen state instance holder.
        ''' </summary>
        Private _currentState As State

#End Region

#Region "Events"

        ''' <summary>
        ''' Any tab change refreshes the whole screen.
        ''' </summary>
        Friend Sub TabChanged(sender As Object, e As EventArgs)

            'Refresh the screen
            _cfg.Refresh()

        End Sub

        ''' <summary>
        ''' The CCH Tax Return Import button has been clicked.
        ''' </summary>
        Public Sub CCHTaxReturnImportButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' The Boolean result is not used here; the function itself shows the outcome to
                ' the user.
                _cfg.BusinessLogic.CCHTaxReturnImport()

            End With

        End Sub

        ''' <summary>
        ''' Exports with the current filter values. The title appends the status text only when a
        ''' status is selected. It appends "From to" only when From is set, and always ends with To,
        ''' or the system date when To is empty, formatted dd MMM yyyy. For example, with no status
        ''' and no From date, the title is "CCH Tax Return Import - " followed by the To date alone.
        ''' </summary>
        Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)

            'Retrieve the fields
            With _cfg.Fields

                ' Export failures are logged and shown in a message, but the screen stays open.
                ' This differs from the filter and key handlers, which abort the screen on any
                ' exception.
                Try

                    'Instantiate a new report helper
                    Dim reporter As New ReportHelper( _
                                New Report( _
                                     $"CCH Tax Return Import{If(.CCHImportStatusIDFilterComboBox.SelectedValue IsNot Nothing, " - " & .CCHImportStatusIDFilterComboBox.SelectedText, "")} - {If(.DateFromFilterDatePicker.Value IsNot Nothing, .DateFromFilterDatePicker.Value, ""):dd MMM yyyy}{If(.DateFromFilterDatePicker.Value IsNot Nothing, " to ", "")}{If(.DateToFilterDatePicker.Value IsNot Nothing, .DateToFilterDatePicker.Value, RENNONOR.SysDate):dd MMM yyyy}", _
                                     .CCHImportStatusIDFilterComboBox.SelectedValue, _
                                     .DateFromFilterDatePicker.Value, _
                                     .DateToFilterDatePicker.Value, _
                                     .IsSuppressedFilterCheckBox.IsChecked.Value, _
                                     .DBSearchTextFilterTextBox.Value))

                    'Try to open it as excel
                    If Not reporter.OpenAsExcel() Then

                        'Show the error message
                        MessageBoxHelper.ShowOK(reporter.ErrorMessage)
                        Exit Sub

                    End If

                Catch ex As CacheItemException

                    ' A CacheItemException carries its own user-facing message, which is shown in
                    ' place of the raw exception text.
                    MainForm.LogCustomMethodException(ex)

                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                    Exit Sub

                Catch ex As Exception

                    MainForm.LogCustomMethodException(ex)

                    MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbCrLf}{vbCrLf}{ex.Message}")
                    Exit Sub

                End Try

            End With


        End Sub

        ''' <summary>
        ''' Keyboard shortcuts for the grid tab: F12 and F11 focus Save and Cancel; Alt+S and Alt+C
        ''' run them. F4 toggles the filter panel, Alt+F applies the filters and Alt+L clears them.
        ''' Every Alt action first requires its button's current permission to be Enabled, so a
        ''' shortcut cannot run a button the screen has disabled or locked.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            'Handle any exceptions
            Try

                'Check for ALT button combinations
                With _cfg

                    'Check for the function key button
                    If e.KeyCode = Keys.F12 Then

                        'Check for the supported screen tab
                        Select Case .Fields.Tabs.SelectedTab

                            ' Only the "Grid" tab has Save and Cancel buttons; on the event log
                            ' tab these keys do nothing.
                            Case "Grid"

                                'Set focus on the save button
                                .Fields.GridSaveButton.Select()

                        End Select

                        Return

                    ElseIf e.Alt And e.KeyCode = Keys.S Then

                        'Check for the save button of the current active screen tab
                        If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                            'Check for the supported screen tab
                            Select Case .Fields.Tabs.SelectedTab

                                Case "Grid"

                                    'Set focus on the save button
                                    .Fields.GridSaveButton.Select()

                                    'Run the button click event
                                    .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)

                            End Select

                        End If

                        Return

                    ElseIf e.KeyCode = Keys.F11 Then

                        'Check for the supported screen tab
                        Select Case .Fields.Tabs.SelectedTab

                            Case "Grid"

                                'Set focus on the cancel button
                                .Fields.GridCancelButton.Select()

                        End Select

                        Return

                    ElseIf e.Alt And e.KeyCode = Keys.C Then

                        'Check for the cancel button of the current active screen tab
                        If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                            'Check for the supported screen tab
                            Select Case .Fields.Tabs.SelectedTab

                                Case "Grid"

                                    'Set focus on the cancel button
                                    .Fields.GridCancelButton.Select()

                                    'Run the button click event
                                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)

                            End Select

                        End If

                        Return

                    ElseIf e.KeyCode = Keys.F4 Then

                        'Check if the filter panel is collapsed
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then

                            'Expand the filters panel
                            _cfg.Fields.FilterPanelExpandButton.Highlight()

                        Else

                            'Collapse the filters panel
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()

                        End If

                        Return

                    ElseIf e.Alt And e.KeyCode = Keys.F Then

                        'Check for the filter button
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                            'Set focus on the filter button
                            .Fields.FilterPanelFilterButton.Select()

                            'Run the button click event
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)

                        End If

                        Return

                    ElseIf e.Alt And e.KeyCode = Keys.L Then

                        'Check for the clear filter button
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                            'Set focus on the clear filter button
                            .Fields.FilterPanelClearButton.Select()

                            'Run the button click event
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)

                        End If

                        Return

                    End If

                End With

            Catch ex As ScreenDataException

                ' ScreenDataException supplies its parameter text and user message, which are
                ' passed through to the abort.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

                Exit Sub

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)
                Exit Sub

            Finally

                ' Finally runs even after Exit Sub in a catch, so an abort flagged in either catch
                ' always reaches the critical-error close.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Initialises the grid once. Data is reloaded only before the screen is initialised, when
        ''' the grid is dirty, or when its cached data is no longer valid. Otherwise switching tabs
        ''' reuses the cache.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

            'Check if the grid needs to be initialised
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            'Check the grid's data or isdirty flag is valid
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then

                'Refresh the grid
                _cfg.DataBinder.Refresh_Grid()

                'Set the control permission dependency to essentially turn on control permissions
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

            End If

        End Sub

        ''' <summary>
        ''' Same rules as the main grid, applied to the event log grid.
        ''' </summary>
        Public Sub RefreshGrids_EventLog_CCHTaxReturnImportTab(sender As Object, e As EventArgs)

            'Check if the grid needs to be initialised
            If Not _cfg.Fields.EventLog_CCHTaxReturnImportGrid.IsInitialised Then _cfg.Fields.EventLog_CCHTaxReturnImportGrid.Initialise()

            'Check the grid's data or isdirty flag is valid
            If Not _cfg.IsInitialised OrElse _cfg.Fields.EventLog_CCHTaxReturnImportGrid.IsDirty OrElse Not EventLog_CCHTaxReturnImportGrid_DATA.IsValid Then

                'Refresh the grid
                _cfg.DataBinder.Refresh_EventLog_CCHTaxReturnImportGrid()

                'Set the control permission dependency to essentially turn on control permissions
                _cfg.Fields.EventLog_CCHTaxReturnImportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

            End If

        End Sub


#End Region

#Region "Grid Events"

        ''' <summary>
        ''' A grid's row has been changed.
        ''' </summary>
        Public Sub Grid_GridChanged(sender As Object, row As GridRow)

            'Check if the row is populated
            If row IsNot Nothing Then

                'Set the row validation indicator column value
                row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)

            End If

            'Refresh the control permissions
            Grid_RefreshControlPermissions(UserInteractionType.Changing, _cfg.Fields.Grid.Name)

        End Sub

        ''' <summary>
        ''' A grid's button is clicked.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

            'Retreive the form fields
            With _cfg.Fields

                'Check for the button name
                Select Case buttonName

                    ' The custom method builds the message; a message box appears only when the
                    ' result has one.
                    Case "GRID_SHOWERRORMESSAGEBUTTON"

                        'Handle any exceptions
                        Try

                            'Construct the error message
                            _cfg.CustomMethodResult = _cfg.CustomMethods.Grid_ShowErrorMessageButton_Click(sender, row)

                            'Validate the custom method
                            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

                        Catch ex As Exception

                            ' Button action failures are logged and shown, but the screen stays
                            ' open.
                            MainForm.LogCustomMethodException(ex)

                            'Show the error message
                            MessageBoxHelper.ShowOK($"An error occurred while performing the button action:{vbCrLf}{vbCrLf}{ex.Message}")
                            Exit Sub

                        End Try

                    ' Rows without an import log ID are ignored. The ClientID is passed to the
                    ' client screen exactly as stored in the row.
                    Case "GRID_EDITCLIENTBUTTON"

                        'Check if the import details are populated
                        If row.Value(Fields.Grid_Columns.TaxReturnImportLogID) Is Nothing Then Exit Sub

                        'Open the client details screen for the client
                        App.MainForm.OpenScreen(GetType(Client.Details.Configuration), New Client.Details.SpawnParameters With {
                                                                                            .ClientID = row.Value(Fields.Grid_Columns.ClientID)}, False)

                    ' Unrecognised button names do nothing.
                    Case Else

                        Exit Sub

                End Select

            End With

        End Sub

        Public Sub EventLog_CCHTaxReturnImportGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

            'Retreive the form fields
            With _cfg.Fields

                'Check for the button name
                Select Case buttonName

                    ' A row-version validation forces a refresh even when the dialog was
                    ' cancelled. The grid then shows the data as it now stands rather than the
                    ' stale row.
                    Case "EVENTLOG_CCHTAXRETURNIMPORTGRID_EDITEVENTLOGBUTTON"

                        'Check if the event log is populated
                        If Not row.Value(.EventLog_CCHTaxReturnImportGrid_Columns.EventLogID) Is Nothing Then

                            'Open the event log parameter editor
                            Dim result As ScreenResult = App.MainForm.OpenDialog(
                                GetType(EventLog.Editor.Configuration),
                                New EventLog.Editor.SpawnParameters With {
                                    .EventLogID = row.Value(Fields.EventLog_CCHTaxReturnImportGrid_Columns.EventLogID)
                                })

                            'Check if the dialog was not cancelled or a row version validation occurred
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation = True Then

                                'Refresh the screen
                                _cfg.Refresh()

                            End If

                        End If

                End Select

            End With

        End Sub

        ''' <summary>
        ''' Only a click on the error button column of a row flagged with an error shows anything.
        ''' An empty error text shows a fixed fallback message instead.
        ''' </summary>
        Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)

            'Retreive the form fields
            With _cfg.Fields

                If column.Equals(.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso
                    row.Value(.Grid_Columns.COLUMN_ERRORFLAG) Then

                    If row.Value(.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then

                        MessageBoxHelper.ShowOK(CType(row.Value(.Grid_Columns.COLUMN_ERRORTEXT), String))

                    Else

                        MessageBoxHelper.ShowOK("The error message could not be retrieved")

                    End If

                End If

            End With

        End Sub

        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

            With _cfg.Fields

                ' AndAlso binds tighter than OrElse, so the parentheses read as: Enabled, or
                ' Locked when the item is neither a data action nor modal. In either case the row
                ' must also have an error message.
                If (.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Locked AndAlso Not .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso Not .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal) AndAlso row.Value(.Grid_Columns.HasErrorMessage) Then

                    'Show the error message
                    Grid_ButtonClick(sender, "GRID_SHOWERRORMESSAGEBUTTON", row)

                End If

            End With

        End Sub

        Friend Sub EventLog_CCHTaxReturnImportGrid_RowDoubleClick(sender As Object, row As GridRow)

            With _cfg.Fields

                ' With no parentheses, AndAlso binds first: Enabled, or Locked when the button is
                ' neither a data action nor modal. This mirrors the check the grid's own
                ' double-click uses.
                If .EventLog_CCHTaxReturnImportGrid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
                    .EventLog_CCHTaxReturnImportGrid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = PermissionType.Locked AndAlso
                    Not .EventLog_CCHTaxReturnImportGrid_Columns.EditEventLogButton.IsDataAction AndAlso
                    Not .EventLog_CCHTaxReturnImportGrid_Columns.EditEventLogButton.ControlPermissions.IsModal Then

                    'Open the event logged against this imported record
                    EventLog_CCHTaxReturnImportGrid_ButtonClick(sender, "EVENTLOG_CCHTAXRETURNIMPORTGRID_EDITEVENTLOGBUTTON", row)

                End If

            End With

        End Sub

#End Region

#Region "Filter Events"

        Public Sub FilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                'Check for invalid filters
                Dim errorMessages As New List(Of String)

                ' Only a From date later than the To date is rejected. With either bound empty the
                ' comparison has no value, the check does not fire, and the range stays open on
                ' that side.
                If .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then errorMessages.Add("'Import Date From' cannot be after 'Import Date To'")

                'Check for filter messages
                If errorMessages.Count > 0 Then

                    'Show the errors
                    MessageBoxHelper.ShowOK(String.Join($"{vbCrLf}", errorMessages))
                    ' Leaves before the caches are cleared, so an invalid filter keeps the grids
                    ' showing their current data.
                    Exit Sub

                End If

                'Reset the grid cache item to force a refresh when the data is next retrieved
                Grid_DATA.CacheItem = Nothing
                ' Both grids are cleared, so the event log grid reloads under the same filters as
                ' the main grid.
                EventLog_CCHTaxReturnImportGrid_DATA.CacheItem = Nothing

                'Set the is filter button clicked flag
                _cfg.IsFilterButtonClicked = True

                'Refresh the screen
                _cfg.Refresh()

            End With

        End Sub

        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

            'Get the fields
            With _cfg.Fields

                'Reset the grid cache item to force a refresh when the data is next retrieved
                Grid_DATA.CacheItem = Nothing
                EventLog_CCHTaxReturnImportGrid_DATA.CacheItem = Nothing

                'Reset the spawn parameters
                _cfg.SpawnParameters = New Screens.CCHTaxReturnImportLog.Details.SpawnParameters

                'Reset the filter textboxes
                .CCHImportStatusIDFilterComboBox.SelectedValue = Nothing
                ' From defaults to one day before the system date and To to empty, giving an
                ' open-ended range. If SysDate has no value, From is left empty as well.
                .DateFromFilterDatePicker.Value = RENNONOR.SysDate?.AddDays(-1)
                .DateToFilterDatePicker.Value = Nothing
                .IsSuppressedFilterCheckBox.IsChecked = False
                .DBSearchTextFilterTextBox.Value = Nothing

                'Reset the filter applied indicator
                _cfg.IsFilterButtonClicked = False

                'Refresh the screen
                _cfg.Refresh()

            End With

        End Sub

        ''' <summary>
        ''' After collapsing, focus moves to the first control in the content panel.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

            'Collapse the filter panel
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            'Select the first control in the layout panel
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

        End Sub

        ''' <summary>
        ''' After expanding, focus moves to the first filter control.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

            'Expand the filter panel
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

            'Select the first filter control
            _cfg.SelectFirstFilter()

        End Sub

        ''' <summary>
        ''' Each filter change decides whether the Filter button is available and drops both grid
        ''' caches. After initialisation it also marks the current results as no longer matching the
        ''' filters.
        ''' </summary>
        Public Sub CCHImportStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            'Handle any exceptions
            Try

                'Get the screen objects
                With _cfg.Fields

                    'Check if any filters are populated
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Reset the grid cache item to force a refresh when the data is next retrieved
                    Grid_DATA.CacheItem = Nothing
                    EventLog_CCHTaxReturnImportGrid_DATA.CacheItem = Nothing

                    'Check if the screen is initialised
                    If _cfg.IsInitialised Then

                        'Reset the filter indicator, which will ensure the clear grid button is disabled
                        _cfg.IsFilterButtonClicked = False

                        'Remove the autoclick of the collapse filter panel button
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    'Refresh the screen state
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

                Exit Sub

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

                Exit Sub

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Entering a From date unchecks Is Suppressed, and checking Is Suppressed clears both
        ''' dates. A date range and the suppressed filter therefore never apply together.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

            'Handle any exceptions
            Try

                'Get the screen objects
                With _cfg.Fields

                    'Check if any filters are populated
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Uncheck the Is Suppressed checkbox
                    If .DateFromFilterDatePicker.Value IsNot Nothing Then .IsSuppressedFilterCheckBox.IsChecked = False

                    'Reset the grid cache item to force a refresh when the data is next retrieved
                    Grid_DATA.CacheItem = Nothing
                    EventLog_CCHTaxReturnImportGrid_DATA.CacheItem = Nothing

                    'Check if the screen is initialised
                    If _cfg.IsInitialised Then

                        'Reset the filter indicator, which will ensure the clear grid button is disabled
                        _cfg.IsFilterButtonClicked = False

                        'Remove the autoclick of the collapse filter panel button
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    'Refresh the screen state
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

                Exit Sub

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

                Exit Sub

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

            'Handle any exceptions
            Try

                'Get the screen objects
                With _cfg.Fields

                    'Check if any filters are populated
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Uncheck the Is Suppressed checkbox
                    If .DateToFilterDatePicker.Value IsNot Nothing Then .IsSuppressedFilterCheckBox.IsChecked = False

                    'Reset the grid cache item to force a refresh when the data is next retrieved
                    Grid_DATA.CacheItem = Nothing
                    EventLog_CCHTaxReturnImportGrid_DATA.CacheItem = Nothing

                    'Check if the screen is initialised
                    If _cfg.IsInitialised Then

                        'Reset the filter indicator, which will ensure the clear grid button is disabled
                        _cfg.IsFilterButtonClicked = False

                        'Remove the autoclick of the collapse filter panel button
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    'Refresh the screen state
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

                Exit Sub

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

                Exit Sub

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub IsSuppressedFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

            'Handle any exceptions
            Try

                'Get the screen objects
                With _cfg.Fields

                    'Check if any filters are populated
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Reset date range if the Is Suppressed checkbox is checked
                    If .IsSuppressedFilterCheckBox.IsChecked = True Then .DateFromFilterDatePicker.Value = Nothing
                    ' Both assignments are guarded, so clearing the dates here does not in turn
                    ' uncheck the box. Likewise, unchecking the box from a date handler does not
                    ' clear the dates again.
                    If .IsSuppressedFilterCheckBox.IsChecked = True Then .DateToFilterDatePicker.Value = Nothing

                    'Reset the grid cache item to force a refresh when the data is next retrieved
                    Grid_DATA.CacheItem = Nothing
                    EventLog_CCHTaxReturnImportGrid_DATA.CacheItem = Nothing

                    'Check if the screen is initialised
                    If _cfg.IsInitialised Then

                        'Reset the filter indicator, which will ensure the clear grid button is disabled
                        _cfg.IsFilterButtonClicked = False

                        'Remove the autoclick of the collapse filter panel button
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    'Refresh the screen state
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

                Exit Sub

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

                Exit Sub

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)

            'Handle any exceptions
            Try

                'Get the screen objects
                With _cfg.Fields

                    'Check if any filters are populated
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Reset the grid cache item to force a refresh when the data is next retrieved
                    Grid_DATA.CacheItem = Nothing
                    EventLog_CCHTaxReturnImportGrid_DATA.CacheItem = Nothing

                    'Check if the screen is initialised
                    If _cfg.IsInitialised Then

                        'Reset the filter indicator, which will ensure the clear grid button is disabled
                        _cfg.IsFilterButtonClicked = False

                        'Remove the autoclick of the collapse filter panel button
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    'Refresh the screen state
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

                Exit Sub

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)
                Exit Sub

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' The two checks are separate rather than ElseIf. The second re-tests for a value because
        ''' the first may already have cleared it. Out-of-range dates are cleared and the bound is
        ''' shown as dd/MM/yyyy.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)

            'Retrieve the form fields
            With _cfg.Fields

                'Check if date was actually entered into the date from control
                If .DateFromFilterDatePicker.Value IsNot Nothing Then

                    'Check if the entered date is a valid date
                    If .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then

                        'Show the error message
                        MessageBoxHelper.ShowOK($"'Import Date From' cannot be before {.DateFromFilterDatePicker.MinValue:dd/MM/yyyy}")

                        'Clear the date control
                        .DateFromFilterDatePicker.Value = Nothing

                    End If

                End If

                'Check if date was actually entered into the date from control
                If .DateFromFilterDatePicker.Value IsNot Nothing Then

                    'Check if the entered date is a valid date
                    If .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then

                        'Show the error message
                        MessageBoxHelper.ShowOK($"'Import Date From' cannot be after {.DateFromFilterDatePicker.MaxValue:dd/MM/yyyy}")

                        'Clear the date control
                        .DateFromFilterDatePicker.Value = Nothing

                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Same range checks as the From date, applied to the To date.
        ''' </summary>
        Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)

            'Retrieve the form fields
            With _cfg.Fields

                'Check if date was actually entered into the date to control
                If .DateToFilterDatePicker.Value IsNot Nothing Then

                    'Check if the entered date is a valid date
                    If .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then

                        'Show the error message
                        MessageBoxHelper.ShowOK($"'Import Date To' cannot be before {.DateToFilterDatePicker.MinValue:dd/MM/yyyy}")

                        'Clear the date control
                        .DateToFilterDatePicker.Value = Nothing

                    End If

                End If

                'Check if date was actually entered into the date to control
                If .DateToFilterDatePicker.Value IsNot Nothing Then

                    'Check if the entered date is a valid date
                    If .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then

                        'Show the error message
                        MessageBoxHelper.ShowOK($"'Import Date To' cannot be after {.DateToFilterDatePicker.MaxValue:dd/MM/yyyy}")

                        'Clear the date control
                        .DateToFilterDatePicker.Value = Nothing

                    End If

                End If

            End With

        End Sub

#End Region

#Region "Screen State Theads"

        ''' <summary>
        ''' Holds the dirty state from the previous call and starts as False. The permission block
        ''' below therefore runs only when the form moves between clean and dirty, never on every
        ''' call. A first call on a clean form leaves the shared menus untouched.
        ''' </summary>
        Private lastScreenModalState As Boolean

        ''' <summary>
        ''' Refreshes the grid control permissions.
        ''' </summary>
        Public Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            With _cfg.Fields

                'Set default permissions
                Dim newMainFormPermissionType,
                    newGridPermissionType As PermissionType

                'Set the default dirty status of all data binders
                Dim isFormDirty As Boolean = _cfg.DataBinder.IsDirty

                'Set the dirty status for all grids and data binders
                If _cfg.Fields.Grid.IsDirty Then isFormDirty = True

                Dim gridIsValid As Boolean = True

                If Not Grid_IsValid() Then gridIsValid = False

                'Check if the modal state has changed
                If isFormDirty <> lastScreenModalState Then

                    'Update the last screen modal state
                    lastScreenModalState = isFormDirty

                    'Set the application modal state
                    App.MainForm.IsModal = isFormDirty

                    'Check if the form is dirty
                    If isFormDirty Then

                        'Restrict all permissions
                        newMainFormPermissionType = PermissionType.Locked
                        ' While dirty, filters, menus and tabs are Locked, but the grid-level
                        ' action buttons are Disabled. Filter, clear, import and export therefore
                        ' cannot run on top of unsaved edits.
                        newGridPermissionType = PermissionType.Disabled

                    Else

                        'Enable all permissions
                        newMainFormPermissionType = PermissionType.Enabled
                        newGridPermissionType = PermissionType.Enabled

                    End If

                    'Update the non active windows (essentially the left menu, top menu and status bar)
                    App.MainForm.SetNonActiveWindows(newMainFormPermissionType)

                    'Set the left and top navigation permissions
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = newMainFormPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = newMainFormPermissionType

                    'Toggle the screen/form tab controls
                    SetScreenTabModalPermissionType("Grid", newMainFormPermissionType)

                    'Toggle all top level screen control filters, fields and buttons
                    .CCHImportStatusIDFilterComboBox.ControlPermissions.ModalPermissionType = newMainFormPermissionType
                    .DateFromFilterDatePicker.ControlPermissions.ModalPermissionType = newMainFormPermissionType
                    .DateToFilterDatePicker.ControlPermissions.ModalPermissionType = newMainFormPermissionType
                    .IsSuppressedFilterCheckBox.ControlPermissions.ModalPermissionType = newMainFormPermissionType
                    .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = newMainFormPermissionType
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = newGridPermissionType
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType = newGridPermissionType
                    ' The import and export buttons follow the grid permission, so neither runs
                    ' while edits are pending.
                    .CCHTaxReturnImportButton.ControlPermissions.ModalPermissionType = newGridPermissionType
                    .ExportReportButton.ControlPermissions.ModalPermissionType = newGridPermissionType

                    'Set the dropdown button permission
                    Fields.Grid_Columns.GridDropdownButton.ControlPermissions.ModalPermissionType = newMainFormPermissionType

                End If

                'Check for any changes on any grids
                If (isFormDirty) AndAlso gridIsValid Then
                    ' Save and Cancel are set on every call, outside the transition block, because
                    ' row validity can change while the form stays dirty. Save needs dirty plus
                    ' all rows valid; Cancel needs only dirty.
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                If isFormDirty Then
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Apply the state to all controls
                .Grid.ApplyPermissionType()

            End With

        End Sub

        ''' <summary>
        ''' Sets the modal state of the screen tab control.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)

            'Get the form controls
            With _cfg.Fields

                ' The named tab is skipped, so the call with "Grid" toggles only the event log
                ' tab. This leaves the user on the grid tab while editing.
                If excludeScreenTab <> "Grid" Then .GridTab.ControlPermissions.ModalPermissionType = permissionType
                If excludeScreenTab <> "EventLog_CCHTaxReturnImport" Then .EventLog_CCHTaxReturnImportTab.ControlPermissions.ModalPermissionType = permissionType

            End With

        End Sub

        ''' <summary>
        ''' Returns True when the grid is Disabled or has no data, so an unloaded grid never blocks
        ''' Save. Otherwise any row whose COLUMN_ISVALID value is False makes the grid invalid.
        ''' </summary>
        Public Function Grid_IsValid() As Boolean

            With _cfg.Fields

                'Returns true if the grid is disabled or has no data
                If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .Grid.Data Is Nothing Then
                    Return True
                End If

                'Check for any invalid rows
                Dim hasInvalidRows As Boolean = .Grid.Data.AsEnumerable.Any(
                    Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))

                'Check if there is a current row ready to be validated
                Dim currentRow As GridRow = .Grid.CurrentRow(True)
                ' With no stored invalid flags on a dirty grid, the current row is checked
                ' directly. Its COLUMN_ISVALID value may not yet reflect edits that are still in
                ' progress.
                If Not hasInvalidRows AndAlso .Grid.IsDirty AndAlso currentRow IsNot Nothing Then
                    'Validate the row
                    Return Grid_RowIsValid(currentRow)
                End If

                Return Not hasInvalidRows

            End With

        End Function

        ''' <summary>
        ''' Any non-null row passes. COLUMN_ISVALID is written from this result whenever a row
        ''' changes.
        ''' </summary>
        Public Function Grid_RowIsValid(row As GridRow) As Boolean

            'Get the form fields
            With _cfg.Fields

                'Return false if the row is nothing
                If row Is Nothing Then Return False

                'Return the result
                Return True

            End With

        End Function

        ''' <summary>
        ''' Builds the state from two things: whether both grid caches are cleared, and whether the
        ''' event log tab is the selected tab.
        ''' </summary>
        Protected Function GetState() As State

            'Get the fields
            With _cfg.Fields

                'Set the comparison state
                Dim currentState As New State(
                    Grid_DATA.CacheItem Is Nothing AndAlso
                EventLog_CCHTaxReturnImportGrid_DATA.CacheItem Is Nothing,
                    .Tabs.SelectedTab = .EventLog_CCHTaxReturnImportTab.Name)

                Return currentState

            End With

        End Function

        ''' <summary>
        ''' Recalculated after every filter change, so the permissions follow the latest state.
        ''' </summary>
        Public Sub RefreshState()

            'Handle any exceptions
            Try

                'Get the fields
                With _cfg.Fields

                    'Set the current screen state
                    _currentState = GetState()

                    'Reset the screen tabs
                    .GridTab.ControlPermissions.ResetState()
                    .EventLog_CCHTaxReturnImportTab.ControlPermissions.ResetState()

                    'Reset the filter controls
                    .CCHImportStatusIDFilterComboBox.ControlPermissions.ResetState()
                    .DateFromFilterDatePicker.ControlPermissions.ResetState()
                    .DateToFilterDatePicker.ControlPermissions.ResetState()
                    .IsSuppressedFilterCheckBox.ControlPermissions.ResetState()
                    .DBSearchTextFilterTextBox.ControlPermissions.ResetState()

                    'Reset the grid control buttons
                    .ExportReportButton.ControlPermissions.ResetState()

                    ' ResetState above clears any previous state permission first, so a lock set
                    ' here lasts only while the condition holds. ApplyPermissionType below must
                    ' run after these assignments for them to take effect.
                    If _currentState.IsCCHTaxReturnImportTab Then .CCHImportStatusIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.Locked
                    If _currentState.IsCCHTaxReturnImportTab Then .DateFromFilterDatePicker.ControlPermissions.StatePermissionType = PermissionType.Locked
                    If _currentState.IsCCHTaxReturnImportTab Then .DateToFilterDatePicker.ControlPermissions.StatePermissionType = PermissionType.Locked
                    If _currentState.IsCCHTaxReturnImportTab Then .IsSuppressedFilterCheckBox.ControlPermissions.StatePermissionType = PermissionType.Locked
                    If _currentState.IsCCHTaxReturnImportTab Then .DBSearchTextFilterTextBox.ControlPermissions.StatePermissionType = PermissionType.Locked
                    If _currentState.HasInvalidGrid Then .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

                    'Set the control state
                    .CCHImportStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                    .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
                    .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
                    .IsSuppressedFilterCheckBox.ControlPermissions.ApplyPermissionType()
                    .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
                    .ExportReportButton.ControlPermissions.ApplyPermissionType()

                    'Toggle the screen tab controls
                    .GridTab.ControlPermissions.ApplyPermissionType()
                    .EventLog_CCHTaxReturnImportTab.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

                Exit Sub

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

                Exit Sub

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region

#Region "Grid Command Buttons"

        ''' <summary>
        ''' Both flags start True, so an enabled Save always saves and then refreshes. On success
        ''' the whole screen refreshes. On failure only the grid reloads and the stored error
        ''' message is shown.
        ''' </summary>
        Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)

            'Set the save flags
            Dim saveGridSuccess = True
            Dim doRefreshGridAfterSave = True
            With _cfg.Fields

                ' Repeats the permission check, so a call from a shortcut or elsewhere cannot save
                ' while Save is unavailable.
                If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                    'Check if the grid should be saved and refreshed
                    If doRefreshGridAfterSave Then

                        'Check if the save can go ahead
                        If saveGridSuccess Then

                            'Save the data
                            saveGridSuccess = _cfg.DataBinder.Grid_Save()

                        End If

                        ' With 3 failing rows, for example, the message starts "3 record(s) could
                        ' not be saved". It is stored on the grid before the reload so it is still
                        ' there after Refresh_Grid.
                        Dim gridErrorMessage As String

                        'Check for a partial success
                        If .Grid.IsPartialSuccess Then

                        End If

                        'Check if there is an error message
                        If .Grid.HasError Then

                            'Set the error message
                            gridErrorMessage = $"{.Grid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."

                            'Save the error message to a cache, which will be used when the data is refreshed
                            .Grid.SaveErrorMessage = gridErrorMessage

                        Else    'Reset the error message

                            'Reset the cache item
                            .Grid.SaveErrorMessage = Nothing

                        End If

                    End If

                    If doRefreshGridAfterSave And saveGridSuccess Then

                        'Refresh the screen
                        _cfg.Refresh()

                    ElseIf doRefreshGridAfterSave Then

                        'Refresh the grid
                        _cfg.DataBinder.Refresh_Grid()

                        'Check if there is a save error message
                        If .Grid.HasError Then

                            'Show the error message
                            MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)

                        End If

                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Discards pending edits by reloading the screen from its data source.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            'Get the form fields
            With _cfg.Fields

                'Refresh the form
                _cfg.Refresh()

            End With

        End Sub

#End Region

#Region "Custom Methods"

        ''' <summary>
        ''' On leaving the grid in an invalid state, a new row that is still current is deleted. An
        ''' unfinished new row therefore does not stay behind.
        ''' </summary>
        Friend Sub Grid_Leave(sender As Object, e As EventArgs)

            With _cfg.Fields

                'Check if the new row is still the current row
                If Not Grid_IsValid() AndAlso .Grid.CurrentRow(False) IsNot Nothing AndAlso
                    .Grid.CurrentRow(False).IsNewRow Then

                    'Delete the row
                    .Grid.DeleteCurrentRow()

                End If

            End With
        End Sub

        ''' <summary>
        ''' Asks for confirmation first; answering No returns False and nothing is queued. Otherwise
        ''' a single immediate schedule request is sent, the screen is refreshed whatever the
        ''' outcome, and the function returns whether the request succeeded.
        ''' </summary>
        Friend Function CCHTaxReturnImport() As Boolean

            'Retireve the form fields
            With _cfg.Fields

            End With

            'Set the message
            Dim message As String = "Are you sure you want to execute the 'CCH Tax Return Import' process?"

            'Check if the confirmation message is anything but yes
            If Not String.IsNullOrEmpty(message) AndAlso
                MessageBoxHelper.ShowYesNo(message) = DialogResult.No Then

                Return False

            End If

            Dim result As ProcResult
            Dim success As Boolean = True

            'Send the immediate schedule request
            result = RENNONOR.DataLayer.DBSchedule_Immediate.Execute(255, Nothing)

            'Check if the procedure executed successfully
            If Not result.Success Then

                ' A failed request still falls through to the refresh below. Only non-validation
                ' failures are logged, but every failure shows its user message. The success
                ' message is shown only after the refresh has run.
                success = False

                'Log the screen proc result error
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

                'Show the proc result error
                MessageBoxHelper.ShowOK(result.UserErrorMessage())

            End If

            'Refresh the screen
            _cfg.Refresh()

            'Check the result
            If success Then

                'Show the success message
                MessageBoxHelper.ShowOK("The 'CCH Tax Return Import' process has been queued for execution by the Job Manager Service")

            End If

            Return success

        End Function

#End Region

    End Class

End Namespace
