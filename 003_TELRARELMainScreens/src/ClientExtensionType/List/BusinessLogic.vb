Imports RalnoRo.WinForms.Controls.Events
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Namespace ClientExtensionType.List

''' <summary>
''' Event logic for the client extension list screen. It covers the filter panel, grid editing, save
''' and cancel, keyboard shortcuts, and the screen state that drives the Export button.
''' </summary>
Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Set only by RefreshState.
    ''' </summary>
    Private _currentState As State
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

#Region "Screen Event Handlers"

    Public Sub ExportReportButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim screenFields As Fields = _cfg.Fields
        Try
            ' Create the report
            Dim excelReport As IReport = New Common.Reports.ClientExtensionType.Excel.Report(
                screenFields.ClientID,
                screenFields.TaxYearFilterComboBox.SelectedValue,
                screenFields.TaxAuthorityIDFilterComboBox.SelectedValue,
                screenFields.ExtensionTypeIDFilterComboBox.SelectedValue,
                screenFields.TaxContactUIDFilterComboBox.SelectedValue,
                screenFields.AdminUIDFilterComboBox.SelectedValue,
                screenFields.ExtensionStatusIDFilterComboBox.SelectedValue)

            ' Use the report helper to open the report
            Dim reportHelper As New ReportHelper(excelReport)
            ' OpenAsExcel returns False on failure and leaves the reason in ErrorMessage.
            If Not reportHelper.OpenAsExcel(Nothing, Nothing) Then
                MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
            End If

        Catch vEx As CacheItemException
            MainForm.LogCustomMethodException(vEx)
            ' CacheItemException carries a message meant for the user, so that message is shown
            ' instead of the raw one.
            MessageBoxHelper.ShowOK(vEx.UserErrorMessage, False)
        Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
            MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbCrLf}{vbCrLf}{ex.Message}", False)
        End Try

    End Sub

    ''' <summary>
    ''' F12 and F11 only move focus to Save or Cancel. Alt+S and Alt+C run the action, and only when
    ''' that button has Full permission and the Grid tab is selected. Each handled key exits, so
    ''' later branches are not tested.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
        Try
            With _cfg
                If (e.KeyCode = Keys.F12) Then
                    If .Fields.Tabs.SelectedTab = "Grid" Then
                        _cfg.Fields.GridSaveButton.Select()
                    End If
                    Exit Sub

                ElseIf (e.Alt And e.KeyCode = Keys.S) Then
                    If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            .Fields.GridSaveButton.Select()
                            ' GridSaveButton_Click ignores its sender and arguments, so passing
                            ' Nothing is enough.
                            .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                        End If
                    End If
                    Exit Sub

                ElseIf (e.KeyCode = Keys.F11) Then
                    If .Fields.Tabs.SelectedTab = "Grid" Then
                        _cfg.Fields.GridCancelButton.Select()
                    End If
                    Exit Sub

                ElseIf (e.Alt And e.KeyCode = Keys.C) Then
                    If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            .Fields.GridCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                    Exit Sub

                ElseIf (e.KeyCode = Keys.F4) Then
                    ' A filter panel column of width zero means the panel is collapsed, so F4
                    ' highlights Expand. Otherwise F4 highlights Collapse.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0.0F Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Exit Sub

                ElseIf (e.Alt And e.KeyCode = Keys.F) Then
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub

                ElseIf (e.Alt And e.KeyCode = Keys.L) Then
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
            End With
        Catch rEX As ScreenDataException
            ' Any exception marks the screen for abort-and-close. The Finally block then reports
            ' it as a critical screen error.
            _cfg.SetAbortAndClose(rEX, rEX.Message, rEX.ParameterText, rEX.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region "Grid"

    ''' <summary>
    ''' The grid is initialised once before its first use. Data is reloaded only when the screen is
    ''' not yet initialised, the grid has pending changes, or the cached grid data is no longer
    ''' valid.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
        ' Refresh the grids if required
        If Not _cfg.Fields.Grid.IsInitialised Then
            _cfg.Fields.Grid.Initialise()
        End If
        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not TELRAREL.Main.Screens.ClientExtensionType.List.Grid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_Grid()
            ' The grid becomes usable only after its data has been loaded.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Full
        End If
    End Sub

    Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
        ' Recalculate the validity of the current row.
        If row IsNot Nothing Then
            ' Stores the row's validity on the row itself so that Grid_IsValid can scan the data
            ' table.
            row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        End If
        ' Runs on every change, including deletions, so the form enters or leaves its modal state
        ' as soon as the grid becomes dirty or clean.
        Grid_RefreshControlPermissions(UserInteractionType.GridChanged, _cfg.Fields.Grid.Name)
    End Sub

    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
        Dim screenFields As Fields = _cfg.Fields
        Select Case buttonName

            Case "GRID_EDITCLIENTEXTENSIONTYPEBUTTON"
                ' A row that has never been saved has no ID, so there is nothing to open in the
                ' editor.
                If row.Value(Fields.Grid_Columns.ClientExtensionTypeID) IsNot Nothing Then
                    Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters With {.ClientExtensionTypeID = row.Value(Fields.Grid_Columns.ClientExtensionTypeID)})
                    ' Refresh the screen if there is a rowversion change or the form is saved
                    If (result.Result <> System.Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation) Then
                        _cfg.Refresh()
                    End If
                End If

            ' There are three delete cases. A saved row with no ID is refused. An unsaved row with
            ' no ID (Nothing or DBNull) is removed outright. A row with an ID only has its
            ' COLUMN_ISDELETED flag toggled, so a second click restores it.
            Case "GRID_DELETEBUTTON"
                If Not screenFields.Grid.CurrentRow(False).IsAdded AndAlso screenFields.Grid.CurrentRow(False).Value(Fields.Grid_Columns.ClientExtensionTypeID) Is Nothing Then
                    ' There are no soft delete columns, so if this is not a newly added row, so there must be a value for the ClientExtensionTypeID
                    MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                    Exit Sub
                ElseIf screenFields.Grid.CurrentRow(False).Value(Fields.Grid_Columns.ClientExtensionTypeID) Is Nothing OrElse screenFields.Grid.CurrentRow(False).Value(Fields.Grid_Columns.ClientExtensionTypeID) Is DBNull.Value Then
                    screenFields.Grid.DeleteCurrentRow()
                Else
                    ' The row stays in the grid with its flag flipped, and it is still counted as
                    ' a pending change.
                    screenFields.Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not screenFields.Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                End If
                screenFields.Grid.RepaintCurrentRow()
                ' The grid is marked dirty in every case that gets this far, so Save and Cancel
                ' become available.
                screenFields.Grid.IsDirty = True
                ' After DeleteCurrentRow the current row may be a different row or Nothing.
                ' Grid_GridChanged skips the validity write for Nothing but still refreshes
                ' permissions.
                Grid_GridChanged(screenFields.Grid, screenFields.Grid.CurrentRow(False))

        End Select
    End Sub

    Friend Sub Grid_RowClick(ByVal sender As Object, ByVal [column] As GridColumn, ByVal row As GridRow)
        Dim screenFields As Fields = _cfg.Fields
        ' The error button only reacts on rows whose error flag is set. An empty error text shows
        ' a fallback message instead.
        If [column].Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
            If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
            Else
                MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
            End If
        End If
    End Sub

    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
        ' Call the [EditClientExtensionTypeButton].Click event
        Dim screenFields As Fields = _cfg.Fields
        ' A read-only user may still open the editor to view the row, as long as the button is not
        ' a data action and is not modal.
        If (Fields.Grid_Columns.EditClientExtensionTypeButton.ControlPermissions.CurrentPermissionType = PermissionType.Full OrElse (Fields.Grid_Columns.EditClientExtensionTypeButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.EditClientExtensionTypeButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditClientExtensionTypeButton.ControlPermissions.IsModal)) Then
            Grid_ButtonClick(sender, "GRID_EDITCLIENTEXTENSIONTYPEBUTTON", row)
        End If

    End Sub

#End Region

#Region "Form Control Events"

    ''' <summary>
    ''' Clearing the cache forces the data to be selected again from the filters rather than reused.
    ''' The clicked flag is set before Refresh is called.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
        ' Always select data according to the filters when clicking this button
        Grid_DATA.CacheItem = Nothing
        ' Refresh the screen
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
    End Sub

    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Throw away the filters
            Grid_DATA.CacheItem = Nothing
            ' The spawn parameters are replaced along with the filter values, so the values the
            ' screen was opened with are dropped too.
            _cfg.SpawnParameters = New SpawnParameters
            .ClientID = Nothing
            .ClientIDFilterSelector.Value = Nothing
            .TaxYearFilterComboBox.SelectedValue = Nothing
            .TaxAuthorityIDFilterComboBox.SelectedValue = Nothing
            .ExtensionTypeIDFilterComboBox.SelectedValue = Nothing
            .TaxContactUIDFilterComboBox.SelectedValue = Nothing
            .AdminUIDFilterComboBox.SelectedValue = Nothing
            .ExtensionStatusIDFilterComboBox.SelectedValue = Nothing
            ' The flag is reset after the filters are cleared, so the screen stays in its
            ' not-yet-filtered state.
            _cfg.IsFilterButtonClicked = False
            ' Reset required control data
            _cfg.Refresh()
        End With
    End Sub

    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
        'Let's show our content panel
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        'Set focus on the first visible control
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub

#Region "ComboBox and Selector Events"

    Public Sub ClientIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Set the client based on the selector filter value
            Dim Result As ScreenResult = App.MainForm.OpenDialog(GetType(Client.Selector.Configuration), New Client.Selector.SpawnParameters With {.ClientID = Nothing})
            If Result.Result <> System.Windows.Forms.DialogResult.Cancel Then
                ' The ID is the value used for filtering. The selector shows only the client name.
                .ClientID = CType(Result.Fields, Client.Selector.Fields).ClientID
                .ClientIDFilterSelector.Value = CType(Result.Fields, Client.Selector.Fields).ClientName
            End If
        End With
    End Sub

    ''' <summary>
    ''' This and each filter handler below follow the same rule. Any filter change keeps the Filter
    ''' button Modal while the filters are invalid and drops the cached grid data. Once the screen
    ''' is initialised, the change also hides the results until Filter is clicked again.
    ''' </summary>
    Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                ' Set the permission type for the [FilterButton] control base on whether the Filters are valid
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modal
                End If

                ' Set the data to be refreshed
                Grid_DATA.CacheItem = Nothing

                ' If the screen has been initialised
                If _cfg.IsInitialised Then
                    'The filter button has not yet been clicked
                    _cfg.IsFilterButtonClicked = False
                    ' Hide the content panel.
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Reset the current screen state
                RefreshState()

            End With
        Catch rEX As ScreenDataException
            _cfg.SetAbortAndClose(rEX, rEX.Message, rEX.ParameterText, rEX.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub TaxYearFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields

                ' Set the permission type for the [FilterButton] control base on whether the Filters are valid
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modal
                End If

                ' Set the data to be refreshed
                Grid_DATA.CacheItem = Nothing

                ' If the screen has been initialised
                If _cfg.IsInitialised Then
                    'The filter button has not yet been clicked
                    _cfg.IsFilterButtonClicked = False
                    ' Hide the content panel.
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Reset the current screen state
                RefreshState()

            End With
        Catch rEX As ScreenDataException
            _cfg.SetAbortAndClose(rEX, rEX.Message, rEX.ParameterText, rEX.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The tax authority drives the extension type list, so changing it rebuilds that list before
    ''' the usual filter reset below.
    ''' </summary>
    Public Sub TaxAuthorityIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields

                ' Set the permission type for the [FilterButton] control base on whether the Filters are valid
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modal
                End If

                ' Clear values
                .ExtensionTypeIDFilterComboBox.SelectedValue = Nothing

                ' Only load the ComboBox data if the dependency item is not blank.
                If .TaxAuthorityIDFilterComboBox.SelectedValue.HasValue Then
                    FILTER_PANEL_DATA.ExtensionTypeID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.ExtensionType.Get(.TaxAuthorityIDFilterComboBox.SelectedValue, False, Nothing)
                    ' A failed lookup raises ScreenDataException, which the catch below turns into
                    ' abort-and-close for the whole screen.
                    If Not FILTER_PANEL_DATA.ExtensionTypeID_CACHEITEM.Success Then
                        Throw New ScreenDataException(FILTER_PANEL_DATA.ExtensionTypeID_CACHEITEM, False, False)
                    End If
                    ' Events are suppressed while the list is filled, so loading items does not
                    ' fire ExtensionTypeIDFilterComboBox_SelectedValueChanged.
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                    .ExtensionTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ExtensionTypeID_CACHEITEM.Data, Common.DAL.Silos.ExtensionType.Fields.EXTENSIONTYPEID, Common.DAL.Silos.ExtensionType.Fields.EXTENSIONTYPENAME)
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                    .ExtensionTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
                Else
                    .ExtensionTypeIDFilterComboBox.Clear()
                    .ExtensionTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If

                ' Set the data to be refreshed
                Grid_DATA.CacheItem = Nothing

                ' If the screen has been initialised
                If _cfg.IsInitialised Then
                    'The filter button has not yet been clicked
                    _cfg.IsFilterButtonClicked = False
                    ' Hide the content panel.
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Reset the current screen state
                RefreshState()

            End With
        Catch rEX As ScreenDataException
            _cfg.SetAbortAndClose(rEX, rEX.Message, rEX.ParameterText, rEX.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub ExtensionTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields

                ' Set the permission type for the [FilterButton] control base on whether the Filters are valid
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modal
                End If

                ' Set the data to be refreshed
                Grid_DATA.CacheItem = Nothing

                ' If the screen has been initialised
                If _cfg.IsInitialised Then
                    'The filter button has not yet been clicked
                    _cfg.IsFilterButtonClicked = False
                    ' Hide the content panel.
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Reset the current screen state
                RefreshState()

            End With
        Catch rEX As ScreenDataException
            _cfg.SetAbortAndClose(rEX, rEX.Message, rEX.ParameterText, rEX.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub TaxContactUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields

                ' Set the permission type for the [FilterButton] control base on whether the Filters are valid
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modal
                End If

                ' Set the data to be refreshed
                Grid_DATA.CacheItem = Nothing

                ' If the screen has been initialised
                If _cfg.IsInitialised Then
                    'The filter button has not yet been clicked
                    _cfg.IsFilterButtonClicked = False
                    ' Hide the content panel.
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Reset the current screen state
                RefreshState()

            End With
        Catch rEX As ScreenDataException
            _cfg.SetAbortAndClose(rEX, rEX.Message, rEX.ParameterText, rEX.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub AdminUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields

                ' Set the permission type for the [FilterButton] control base on whether the Filters are valid
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modal
                End If

                ' Set the data to be refreshed
                Grid_DATA.CacheItem = Nothing

                ' If the screen has been initialised
                If _cfg.IsInitialised Then
                    'The filter button has not yet been clicked
                    _cfg.IsFilterButtonClicked = False
                    ' Hide the content panel.
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Reset the current screen state
                RefreshState()

            End With
        Catch rEX As ScreenDataException
            _cfg.SetAbortAndClose(rEX, rEX.Message, rEX.ParameterText, rEX.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub ExtensionStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields

                ' Set the permission type for the [FilterButton] control base on whether the Filters are valid
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modal
                End If

                ' Set the data to be refreshed
                Grid_DATA.CacheItem = Nothing

                ' If the screen has been initialised
                If _cfg.IsInitialised Then
                    'The filter button has not yet been clicked
                    _cfg.IsFilterButtonClicked = False
                    ' Hide the content panel.
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Reset the current screen state
                RefreshState()

            End With
        Catch rEX As ScreenDataException
            _cfg.SetAbortAndClose(rEX, rEX.Message, rEX.ParameterText, rEX.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#End Region

#Region "Form Control Permissions"

    ''' <summary>
    ''' Recomputes the save/cancel and window-wide permissions after any grid change. The form
    ''' counts as modal while either the data binder or the grid is dirty. While modal, the user
    ''' must save or cancel before using menus, other windows or the filters.
    ''' </summary>
    Public Sub Grid_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = UserInteractionType.None, Optional ByVal gridName As String = Nothing)
        With _cfg.Fields
            ' Get the current modal state with regards to any being made to the grid.
            Dim bIsModal As Boolean = _cfg.DataBinder.IsDirty
            If _cfg.Fields.Grid.IsDirty Then bIsModal = True
            Dim bIsValid As Boolean = True
            If Not Grid_IsValid() Then bIsValid = False

            ' Set the form's modal state and associated permissions, if the modal state of the form has changed
            Static bIsModalPrevious As Boolean
            If bIsModal <> bIsModalPrevious Then
                bIsModalPrevious = bIsModal
                App.MainForm.IsModal = bIsModal
                Dim NonActiveWindowsPermissionType As PermissionType
                Dim ModalControlPermissionType As PermissionType
                ' Other MDI windows and the menus go read-only while modal. The buttons that start
                ' a new action (filter, clear, export, client selector) go Modal until the edit is
                ' saved or cancelled.
                If bIsModal Then
                    NonActiveWindowsPermissionType = PermissionType.ReadOnly
                    ModalControlPermissionType = PermissionType.Modal
                Else
                    NonActiveWindowsPermissionType = PermissionType.Full
                    ModalControlPermissionType = PermissionType.Full
                End If

                'Set the modal state of all MDI Client windows
                App.MainForm.SetNonActiveWindows(NonActiveWindowsPermissionType)

                ' Set the control permissions of all of the form's controls
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = NonActiveWindowsPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = NonActiveWindowsPermissionType

                ' When NOT in a modal state, the only modal controls permissions are those which never fire
                ' a validation event and those which are specifically designed to work while another action
                ' is being performed.

                ' -- Filter Panel Controls

                ' All of the filter controls
                .ClientIDFilterSelector.ControlPermissions.ModalPermissionType = NonActiveWindowsPermissionType
                .ClientIDFilterSelector_Button.ControlPermissions.ModalPermissionType = ModalControlPermissionType
                .TaxYearFilterComboBox.ControlPermissions.ModalPermissionType = NonActiveWindowsPermissionType
                .TaxAuthorityIDFilterComboBox.ControlPermissions.ModalPermissionType = NonActiveWindowsPermissionType
                .ExtensionTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = NonActiveWindowsPermissionType
                .TaxContactUIDFilterComboBox.ControlPermissions.ModalPermissionType = NonActiveWindowsPermissionType
                .AdminUIDFilterComboBox.ControlPermissions.ModalPermissionType = NonActiveWindowsPermissionType
                .ExtensionStatusIDFilterComboBox.ControlPermissions.ModalPermissionType = NonActiveWindowsPermissionType

                ' The [Filter] and [Clear] buttons
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = ModalControlPermissionType
                .FilterPanelClearButton.ControlPermissions.ModalPermissionType = ModalControlPermissionType

                ' The [ExportReportButton] control
                .ExportReportButton.ControlPermissions.ModalPermissionType = ModalControlPermissionType

                ' -- Object Grid Data Action Buttons
                Fields.Grid_Columns.EditClientExtensionTypeButton.ControlPermissions.ModalPermissionType = NonActiveWindowsPermissionType

            End If

            ' Now that we know whether the form is in a modal state or not, we can set the grid 
            ' specific Control Permissions.
            If bIsModal AndAlso bIsValid Then
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Full
            Else
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Modal
            End If
            If bIsModal Then
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Full
            Else
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Modal
            End If

            ' Apply all control permissions set above.
            .Grid.ApplyPermissionType()
        End With
    End Sub

    ''' <summary>
    ''' A grid whose permission is Modal, or that has no data, counts as valid so it never blocks
    ''' saving or leaving.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean
        Dim screenFields As Fields = _cfg.Fields
        If screenFields.Grid.ControlPermissions.CurrentPermissionType = PermissionType.Modal OrElse (screenFields.Grid.Data Is Nothing) Then Return True
        ' Reads the stored COLUMN_ISVALID flags instead of re-checking every row.
        Dim bFound = screenFields.Grid.Data.AsEnumerable.Any(Function(row) Not (row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)))
        Dim currentRow As GridRow = screenFields.Grid.CurrentRow(True)
        ' In this class the stored flag is written only by Grid_GridChanged, so it can lag behind
        ' an edit in progress. When no stored flag is false and the grid is dirty, the current row
        ' is re-checked live.
        If Not bFound AndAlso screenFields.Grid.IsDirty AndAlso currentRow IsNot Nothing Then Return Grid_RowIsValid(currentRow)
        Return Not bFound
    End Function

    ''' <summary>
    ''' Returns False only when the row is Nothing. Any other row is reported as valid.
    ''' </summary>
    Public Function Grid_RowIsValid(ByVal row As GridRow) As Boolean
        Dim Field_Nullable As System.Nullable(Of Boolean)
        With _cfg.Fields
            If row Is Nothing Then Return False
            Field_Nullable = CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED))
            Return True
        End With
    End Function

#End Region

#Region "State"

    ''' <summary>
    ''' There is no grid data when nothing is cached or the cached data is empty. Either case
    ''' disables Export.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
        End With
    End Function

    ''' <summary>
    ''' Always call this after changing Grid_DATA.CacheItem so the grid tab and the Export button
    ''' match the data.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                ' Set the screen state
                _currentState = GetState()

                ' Reset the state of the grid tab.
                .GridTab.ControlPermissions.ResetState()

                ' Now that we know the state, set the state permission levels for the dependent controls
                .ExportReportButton.ControlPermissions.ResetState()

                If _currentState.HasNoGridData Then
                    .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Modal
                End If

                ' Apply all control permissions set above.
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
            End With

        Catch rEX As ScreenDataException
            _cfg.SetAbortAndClose(rEX, rEX.Message, rEX.ParameterText, rEX.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region "Save and Cancel"

    ''' <summary>
    ''' Both flags start True, so a save is attempted whenever the Save button has Full permission.
    ''' This check also guards the Alt+S shortcut.
    ''' </summary>
    Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)
        Dim bCanSaveGrid As Boolean = True
        Dim bGridSaved As Boolean = True

        With _cfg.Fields
            ' Save the clients grid data, if the Save button is enabled
            If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then

                If bCanSaveGrid Then
                    ' Perform the save if required
                    If bGridSaved Then bGridSaved = _cfg.DataBinder.Grid_Save()

                    ' Set the error message to add to the ContentPanel at the top right
                    If .Grid.HasError Then
                        ' For example, an ErrorCount of 3 gives "3 record(s) could not be saved.
                        ' ..."
                        .Grid.SaveErrorMessage = $"{.Grid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                    Else
                        .Grid.SaveErrorMessage = Nothing
                    End If
                End If

                ' A full success reloads the whole screen. A partial save reloads only the grid
                ' and shows the error summary.
                If bCanSaveGrid And bGridSaved Then
                    ' Successfully saved the data.
                    _cfg.Refresh()
                ElseIf bCanSaveGrid Then
                    ' Partially successful save, so just refresh the Grid data
                    _cfg.DataBinder.Refresh_Grid()
                    If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
                End If

            End If
        End With
    End Sub

    ''' <summary>
    ''' Cancelling discards pending grid edits by reloading the screen.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.Refresh()
        End With
    End Sub

#End Region

#Region "Leave Events"

    Friend Sub Grid_Leave(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' A new row that is still current when the grid is left while invalid is discarded
            ' rather than kept.
            If Not Grid_IsValid() AndAlso .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow Then
                .Grid.DeleteCurrentRow()
            End If
        End With
    End Sub

#End Region

End Class
End Namespace
