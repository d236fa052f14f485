' Drives an extension-type list screen: a filter panel of tax authority, project type and an
' is-active checkbox; an editable grid; and save and cancel actions, all reached through the
' shared Configuration held in _cfg. Filter changes clear Grid_DATA.CacheItem and hide the content
' panel until the filter button calls _cfg.Refresh again. Grid edits mark rows valid or invalid,
' and each change goes through Grid_RefreshControlPermissions. That method switches the whole main
' form between modal and non-modal while the grid or DataBinder has unsaved changes. Errors in the
' keyboard and filter handlers are routed to SetAbortAndClose, and the screen is then closed
' through MainForm.ScreenCriticalError.
Option Explicit On

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Events
Imports TELRAREL.Common.Structures

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace ExtensionType.List

    ''' <summary>
    ''' Holds no data of its own apart from the last applied modal state. It reads and changes
    ''' controls through _cfg.Fields and loads data through _cfg.DataBinder.
    ''' </summary>
    Public Class BusinessLogic

#Region "Fields"

        ''' <summary>
        ''' This is the one link to the screen's controls, data binder and refresh logic, and every
        ''' handler below goes through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

        ''' <summary>
        ''' The configuration must be fully built before any handler runs, because every member
        ''' dereferences _cfg without a null check.
        ''' </summary>
        Public Sub New(config As Configuration)
            ' ********************************************************************************
            ' Constructor.
            ' ********************************************************************************
            _cfg = config
        End Sub

#Region "Screen"

        ''' <summary>
        ''' Maps keyboard shortcuts to screen actions. F12 and F11 only move focus to the save or
        ''' cancel button on the Grid tab. The Alt combinations also run the matching handler, but
        ''' only when that button's current permission is Enabled. Alt+S, for example, does nothing
        ''' while the save button is Disabled because the grid holds an invalid row.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Dim cfg As Configuration = _cfg

            ' ********************************************************************************
            ' Key press.
            ' ********************************************************************************
            Try
                ' The branches are tested in order and only the first match runs. Plain F-keys and
                ' Alt combinations therefore never both fire for one key press.
                If e.KeyCode = Keys.F12 Then
                    ' Save

                    With _cfg.Fields
                        If cfg.Fields.Tabs.SelectedTab = "Grid" Then
                            .GridSaveButton.Select()
                        End If
                    End With

                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' Save (Alt Key)

                    With cfg.Fields
                        ' The permission check keeps the shortcut from saving when the button
                        ' would refuse the click. GridSaveButton_Click checks the same permission
                        ' again anyway.
                        If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso cfg.Fields.Tabs.SelectedTab = "Grid" Then
                            .GridSaveButton.Select()
                            cfg.BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                        End If
                    End With

                ElseIf e.KeyCode = Keys.F11 Then
                    ' Cancel

                    With _cfg.Fields
                        If cfg.Fields.Tabs.SelectedTab = "Grid" Then
                            .GridCancelButton.Select()
                        End If
                    End With

                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    ' Cancel (Alt Key)

                    With cfg.Fields
                        If .GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso cfg.Fields.Tabs.SelectedTab = "Grid" Then
                            .GridCancelButton.Select()
                            cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End With

                ElseIf e.KeyCode = Keys.F4 Then
                    ' F4 acts as a toggle. A zero-width expanded filter column means the panel is
                    ' collapsed, so the expand button is highlighted; otherwise the collapse
                    ' button is highlighted.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If

                ElseIf e.Alt And e.KeyCode = Keys.F Then
                    ' Apply Filters (Alt Key)

                    With cfg.Fields
                        If .FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .FilterPanelFilterButton.Select()
                            cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                    End With

                ElseIf e.Alt And e.KeyCode = Keys.L Then
                    ' Clear Filters

                    With cfg.Fields
                        If .FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .FilterPanelClearButton.Select()
                            cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                    End With

                End If

            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own parameter text and user message, and these
                ' are passed on so the critical-error screen can show them.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Both catch branches set IsAbortAndClose, so the screen is shut down whenever any
                ' shortcut handler fails.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

#End Region

#Region "Grid"

        ''' <summary>
        ''' The grid is initialised lazily on first use. It is then reloaded through the DataBinder
        ''' only when something has made the current data stale.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            ' ****************************************************************************************************
            ' Prepare for refreshing the Grid.
            ' ****************************************************************************************************
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            ' Just refresh the Grid if we must.
            If (_cfg.IsInitialised _
             AndAlso _cfg.Fields.Grid.IsDirty = False _
             AndAlso Grid_DATA.IsValid = True) Then
                ' The reload is skipped only when all three hold: the screen is initialised, the
                ' grid has no unsaved edits, and Grid_DATA is still valid. A filter change clears
                ' the cache, which forces the reload path.
                Return
            End If

            ' Refresh the Grid.
            _cfg.DataBinder.Refresh_Grid()

            ' Set the dependency permission for the next control on the Screen.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End Sub

        ''' <summary>
        ''' Runs after any edit, including one made by the delete button. It keeps the row's stored
        ''' validity flag in step with the row's values, then recalculates modality and button
        ''' permissions.
        ''' </summary>
        Public Sub Grid_GridChanged(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            ' ********************************************************************************
            ' The grid has been made dirty.
            ' ********************************************************************************
            If row IsNot Nothing Then
                ' Grid_IsValid counts invalid rows from this COLUMN_ISVALID value, so it has to be
                ' rewritten on every change for the save button to reflect the current data.
                row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
            End If
            ' The interaction type and grid name are passed along. Re-evaluating permissions here
            ' is what enables the save and cancel buttons after the first edit.
            Grid_RefreshControlPermissions(UserInteractionType.Modal, _cfg.Fields.Grid.Name)

        End Sub

        ''' <summary>
        ''' When a cell editor opens on a row with no ExtensionTypeID, which is a row not yet saved,
        ''' it fills any blank project type and tax authority from the current filter selections.
        ''' New rows therefore inherit the filter context.
        ''' </summary>
        Public Sub Grid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
            ' ********************************************************************************
            ' Intialise a cell in a row.
            ' ********************************************************************************
            With _cfg.Fields

                ' Existing rows are never changed here, and a value the user already entered is
                ' kept, because both conditions must be Nothing before the default is copied.
                If row.Value(Fields.Grid_Columns.ExtensionTypeID) Is Nothing Then
                    If row.Value(Fields.Grid_Columns.FilterProjectTypeID) Is Nothing Then
                        row.Value(Fields.Grid_Columns.FilterProjectTypeID) = .FilterProjectTypeIDFilterComboBox.SelectedValue
                    End If
                End If

                ' The same rule applied to the tax authority: an unsaved row with no
                ' TaxAuthorityID takes the filter combo's current value, which may itself be
                ' Nothing.
                If row.Value(Fields.Grid_Columns.ExtensionTypeID) Is Nothing Then
                    If row.Value(Fields.Grid_Columns.TaxAuthorityID) Is Nothing Then
                        row.Value(Fields.Grid_Columns.TaxAuthorityID) = .TaxAuthorityIDFilterComboBox.SelectedValue
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Dispatches grid button clicks by name. Unknown names fall through the Select Case and do
        ''' nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            ' ********************************************************************************
            ' A button on the grid has been clicked.
            ' ********************************************************************************
            With _cfg.Fields
                Select Case buttonName

                    ' Opens the project type list screen, filtered to this row's extension type.
                    ' Rows without a saved ID, whether Nothing or DBNull, open nothing.
                    Case "GRID_VIEWPROJECTTYPEBUTTON"
                        ' Both Nothing and DBNull.Value are checked, because an unsaved row may
                        ' hold either and neither can be converted to a usable filter ID.
                        If row.Value(Fields.Grid_Columns.ExtensionTypeID) IsNot Nothing AndAlso row.Value(Fields.Grid_Columns.ExtensionTypeID) IsNot DBNull.Value Then
                            App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.ProjectType.List.Configuration), New TELRAREL.Main.Screens.ProjectType.List.SpawnParameters With {
                                .FilterExtensionTypeID = CType(row.Value(Fields.Grid_Columns.ExtensionTypeID), Integer?)
                            })
                        End If

                    ' Deletion works on the grid's current row rather than the row argument. It
                    ' removes unsaved rows outright and toggles a soft-delete flag on saved ones.
                    Case "GRID_DELETEBUTTON"
                        ' A row that is neither newly added nor carries an ID cannot be mapped to
                        ' a database record, so the user is told and nothing changes.
                        If Not .Grid.CurrentRow.IsAdded AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.ExtensionTypeID) Is Nothing Then
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                            Return
                        End If

                        ' Unsaved rows are removed at once. Saved rows have their COLUMN_ISDELETED
                        ' value flipped, so a second click restores the row; the deletion itself
                        ' happens on save.
                        If (.Grid.CurrentRow.Value(Fields.Grid_Columns.ExtensionTypeID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.ExtensionTypeID) Is DBNull.Value) Then
                            ' If it has not been saved in the DB then just delete it.
                            .Grid.DeleteCurrentRow()
                        Else
                            ' Amend the delete flag.
                            .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                        End If

                        ' The repaint shows the changed delete state. Setting IsDirty then makes
                        ' the screen modal through the permission refresh that Grid_GridChanged
                        ' triggers.
                        .Grid.RepaintCurrentRow()
                        .Grid.IsDirty = True
                        ' This recomputes the row's validity as well; a soft-deleted row always
                        ' counts as valid in Grid_RowIsValid.
                        Grid_GridChanged(.Grid, .Grid.CurrentRow)

                End Select
            End With

        End Sub

        ''' <summary>
        ''' Only clicks on the error-button column of a row whose error flag is set do anything.
        ''' Those show the save error stored on the row, which GridSaveButton_Click points the user
        ''' to.
        ''' </summary>
        Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            ' ****************************************************************************************************
            ' Handle when a Grid row has been clicked (not double-clicked).
            ' ****************************************************************************************************
            With _cfg.Fields

                ' CBool on the error flag needs a value that converts to Boolean. The column check
                ' comes first, so clicks on other columns never evaluate the flag.
                If (column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG))) Then
                    ' If the user clicks the error button then show an OK message box.
                    If (row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "") Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)))
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' A double-click is a shortcut for the view-project-type button, allowed when that button
        ''' is Enabled. It is also allowed when the button is ReadOnly, is not a data action and the
        ''' screen is not modal, so browsing still works where editing is blocked.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
            ' ****************************************************************************************************
            ' Handle when a Grid row has been dobule-clicked.
            ' ****************************************************************************************************
            With _cfg.Fields

                ' Grid_ButtonClick still checks that the row has an ExtensionTypeID, so
                ' double-clicking an unsaved row opens nothing.
                If (Fields.Grid_Columns.ViewProjectTypeButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
                OrElse (Fields.Grid_Columns.ViewProjectTypeButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly _
                AndAlso Fields.Grid_Columns.ViewProjectTypeButton.IsDataAction = False AndAlso Fields.Grid_Columns.ViewProjectTypeButton.ControlPermissions.IsModal = False)) Then

                    Grid_ButtonClick(sender, "GRID_VIEWPROJECTTYPEBUTTON", row)

                End If

            End With
        End Sub

#End Region

#Region "Filter Panel"

        ''' <summary>
        ''' The cache is cleared and IsFilterButtonClicked is set before Refresh, so the refresh
        ''' reloads grid data for the current filters instead of reusing the old cached result.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            ' ********************************************************************************
            ' The filter button has been clicked. Perform any data changes before filtering
            ' the Grid.
            ' ********************************************************************************
            With _cfg.Fields

                ' Clearing the cache makes Grid_DATA no longer valid, which in turn lets
                ' RefreshGrids_GridTab get past its early return.
                Grid_DATA.CacheItem = Nothing

                ' The fact is we have clicked the filter button
                _cfg.IsFilterButtonClicked = True
                ' Refresh reads IsFilterButtonClicked, so the flag must be set first.
                _cfg.Refresh()

            End With
        End Sub

        ''' <summary>
        ''' Restores the default filters: no tax authority, no project type and active records only.
        ''' Fresh SpawnParameters replace any filter passed in when the screen was opened from
        ''' another screen.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            ' ********************************************************************************
            ' The clear button has been clicked. Perform any data changes before filtering
            ' the Grid.
            ' ********************************************************************************
            With _cfg.Fields

                Grid_DATA.CacheItem = Nothing
                ' Without this, values from an opening screen, such as an ExtensionTypeID filter,
                ' could be applied again by the refresh.
                _cfg.SpawnParameters = New SpawnParameters()

                .TaxAuthorityIDFilterComboBox.SelectedValue = Nothing
                .FilterProjectTypeIDFilterComboBox.SelectedValue = Nothing
                ' The default state has the is-active filter checked, not cleared, so only active
                ' extension types are shown after clearing.
                .IsActiveFilterCheckBox.IsChecked = True

                ' Unlike FilterButton_Click, this leaves IsFilterButtonClicked False before
                ' refreshing.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()

            End With
        End Sub

        ''' <summary>
        ''' After collapsing the filter panel, focus moves to the first control of the content panel
        ''' so keyboard input continues in the grid area.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            ' ********************************************************************************
            ' Hide the Filter panel and display the collapse button.
            ' ********************************************************************************
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' The cast to TableLayoutPanel and Controls(0) both need the content panel to exist
            ' and hold at least one child control.
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
        End Sub

        ''' <summary>
        ''' Expands the filter panel and puts focus on the first filter control, the reverse of
        ''' CollapseFilterButton_Click.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            ' ********************************************************************************
            ' Hide the Filter panel and display the collapse button.
            ' ********************************************************************************
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            ' SelectFirstFilter runs after ExpandFilterPanel so the focused control is already
            ' visible.
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' The tax authority is the parent filter. A change revalidates the filters, rebuilds the
        ''' dependent project type list from data for the chosen authority, and hides the grid until
        ''' the filter button is pressed again.
        ''' </summary>
        Public Sub TaxAuthorityIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            ' ********************************************************************************
            ' The selected value in the AuthorityIDFilterComboBox has changed.
            ' ********************************************************************************
            Try

                With _cfg.Fields

                    ' Validate the Screen Filters.
                    If _cfg.DataBinder.Filters_IsValid Then
                        ' The filter button's modal permission follows the DataBinder's filter
                        ' validation, so an invalid combination cannot be applied.
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Set the dependent control's (ProjectTypeIDFilterComboBox) permissions and SelectedValue.
                    .FilterProjectTypeIDFilterComboBox.SelectedValue = Nothing
                    ' A selected authority loads the project types for it. With no authority, the
                    ' project type combo is emptied and made read-only, so a project type can only
                    ' be picked after an authority.
                    If .TaxAuthorityIDFilterComboBox.SelectedValue IsNot Nothing Then
                        ' Get the cache item for the next control.
                        FILTER_PANEL_DATA.FilterProjectTypeID_CACHEITEM = TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectType_SimpleList.Get(
                            False,
                            Nothing,
                            .TaxAuthorityIDFilterComboBox.SelectedValue,
                            False
                            )
                        ' A failed load throws, and the catch below turns the failure into
                        ' SetAbortAndClose and closes the screen.
                        If Not FILTER_PANEL_DATA.FilterProjectTypeID_CACHEITEM.Success Then
                            Throw New ScreenDataException(FILTER_PANEL_DATA.FilterProjectTypeID_CACHEITEM, False, False)
                        End If

                        ' Initialise the next control.
                        WFSV.IsSuppressEvents = True
                        ' The Initialize call is wrapped by setting WFSV.IsSuppressEvents True
                        ' then False. The flag is back to False once the list is filled.
                        .FilterProjectTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterProjectTypeID_CACHEITEM.Data, ProjectType_SimpleList.Fields.PROJECTTYPEID, ProjectType_SimpleList.Fields.PROJECTTYPECODE)
                        WFSV.IsSuppressEvents = False

                        ' Set the dependection permission for the next control.
                        .FilterProjectTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        ' Clear the next control.
                        .FilterProjectTypeIDFilterComboBox.Clear()

                        ' Set the dependection permission for the next control.
                        .FilterProjectTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If

                    ' Set the data cache.
                    Grid_DATA.CacheItem = Nothing

                    ' Refresh the Grid if initialised.
                    If _cfg.IsInitialised Then
                        ' While the screen is initialised, a filter change hides the content panel
                        ' and resets IsFilterButtonClicked. The grid is not reloaded until
                        ' FilterButton_Click runs.
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Child filter handler. It follows the same revalidate, clear-cache and hide-content steps
        ''' as the tax authority handler but loads no further data.
        ''' </summary>
        Public Sub FilterProjectTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            ' ********************************************************************************
            ' The selected value in the FilterProjectTypeIDFilterComboBox has changed.
            ' ********************************************************************************
            Try

                With _cfg.Fields

                    ' Validate the Screen Filters.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Set the data cache.
                    Grid_DATA.CacheItem = Nothing

                    ' Refresh the Grid if initialised.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Handles the is-active checkbox with the same revalidate, clear-cache and hide-content
        ''' sequence as the other filter handlers.
        ''' </summary>
        Public Sub IsActiveFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            ' ********************************************************************************
            ' The Is Active checkbox filter has changed.
            ' ********************************************************************************
            Try

                With _cfg.Fields

                    ' Validate the Screen Filters.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Set the data cache.
                    Grid_DATA.CacheItem = Nothing

                    ' Refresh the Grid if initialised.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region "Control Permissions"

        ''' <summary>
        ''' Remembers the modality last applied to the main form. The form-wide permission changes
        ''' in Grid_RefreshControlPermissions then run only when modality actually switches.
        ''' </summary>
        Private _isModal As Boolean

        ''' <summary>
        ''' Computes modality from unsaved changes in the DataBinder or the grid. On a switch, it
        ''' locks or unlocks menus, other windows, filters and the view button. The save and cancel
        ''' buttons are set on every call. For example, the first edit to a clean grid makes isModal
        ''' True: menus and filter combos become ReadOnly, and the filter and clear buttons become
        ''' Disabled.
        ''' </summary>
        Public Sub Grid_RefreshControlPermissions(
                userInteractionType As UserInteractionType,
                Optional gridName As String = Nothing
                )
            ' ****************************************************************************************************
            ' Refresh permissions, based on the user's actions, or specified by the screen definition
            ' of which controls to update in response to a particular user interaction.
            ' ****************************************************************************************************
            Dim disabledPermission As PermissionType
            Dim alwaysDisabledPermission As PermissionType
            Dim isModal As Boolean = False

            With _cfg.Fields

                ' Set the modal status.
                If _cfg.DataBinder.IsDirty = True Then isModal = True
                ' Either source of unsaved changes is enough to make the screen modal; a save or
                ' refresh has to clear both before the lock lifts.
                If _cfg.Fields.Grid.IsDirty = True Then isModal = True

                Dim isGridValid As Boolean = True
                ' Validity is calculated on every call, even when modality has not changed,
                ' because the save button depends on it after each edit.
                If Grid_IsValid() = False Then isGridValid = False

                ' Update modal status.
                If isModal <> _isModal Then
                    ' The field is updated before the form-wide changes, so repeated calls in the
                    ' same modal state skip this whole block.
                    _isModal = isModal

                    ' Set the modality of the screen.
                    App.MainForm.IsModal = isModal
                    ' Modal mode uses two levels: ordinary navigation becomes ReadOnly, while the
                    ' filter and clear buttons become fully Disabled. Leaving modal mode restores
                    ' both levels to Enabled.
                    If isModal = True Then
                        disabledPermission = PermissionType.ReadOnly
                        alwaysDisabledPermission = PermissionType.Disabled
                    Else
                        disabledPermission = PermissionType.Enabled
                        alwaysDisabledPermission = PermissionType.Enabled
                    End If

                    ' Left/Top Menu and other windows.
                    App.MainForm.SetNonActiveWindows(disabledPermission)
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = disabledPermission
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = disabledPermission

                    ' Filter controls.
                    .TaxAuthorityIDFilterComboBox.ControlPermissions.ModalPermissionType = disabledPermission
                    .FilterProjectTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = disabledPermission
                    .IsActiveFilterCheckBox.ControlPermissions.ModalPermissionType = disabledPermission
                    ' The filter and clear buttons use the stricter level, because applying or
                    ' clearing filters would refresh and lose the unsaved edits.
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = alwaysDisabledPermission
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType = alwaysDisabledPermission

                    ' Grid Buttons.
                    Fields.Grid_Columns.ViewProjectTypeButton.ControlPermissions.ModalPermissionType = disabledPermission

                End If

                ' Grid save button and cancel button.
                If isModal = True AndAlso isGridValid <> False Then
                    ' Save needs unsaved changes and a valid grid. A dirty grid with one row
                    ' missing its ExtensionTypeName keeps save Disabled while cancel stays
                    ' Enabled.
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                ' Cancel depends only on modality, so the user can always back out of invalid
                ' edits.
                If isModal = True Then
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Apply permissions.
                .Grid.ApplyPermissionType()

            End With

        End Sub

#End Region

#Region "Validation"

        ''' <summary>
        ''' Returns True when the grid is disabled or has no data. Otherwise it returns False if any
        ''' row's stored COLUMN_ISVALID is False. When none are stored as invalid and the grid is
        ''' dirty, the current row's live values decide, which catches an edit whose stored flag has
        ''' not yet been refreshed.
        ''' </summary>
        Public Function Grid_IsValid() As Boolean
            ' ****************************************************************************************************
            ' Determines whether the grid is in a valid state.
            ' ****************************************************************************************************
            With _cfg.Fields

                ' Must be enabled.
                If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .Grid.Data Is Nothing Then Return True

                ' Check if all rows are valid.
                Dim anyRowsInvalid As Boolean = (From row As DataRow In .Grid.Data Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)).Any

                ' Get the current grid row.
                Dim currentRow As RalnoRo.WinForms.Controls.Grids.GridRow = .Grid.CurrentRow(True)

                ' When no rows are invalid and the grid is dirty, the current row decides; otherwise valid only if no rows are invalid.
                If Not anyRowsInvalid AndAlso .Grid.IsDirty = True AndAlso currentRow IsNot Nothing Then
                    ' For example, every stored flag is True but the current row now has
                    ' ExtensionDueDay -1, so this returns False and save stays disabled.
                    Return Grid_RowIsValid(currentRow)
                Else
                    Return Not anyRowsInvalid
                End If

            End With
        End Function

        ''' <summary>
        ''' Checks one row against the screen's rules, reading each column through ValidationValue.
        ''' </summary>
        Public Function Grid_RowIsValid(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean
            ' ****************************************************************************************************
            ' Validate a row in the Grid.
            ' ****************************************************************************************************
            With _cfg.Fields

                ' A missing row counts as invalid, so callers fail closed when there is no current
                ' row.
                If row Is Nothing Then Return False
                ' A row is always valid if it is deleted.
                If CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) = True Then Return True

                ' A name is required; the due day and year offset must not be negative. A due day
                ' of 0 passes, while -1 fails.
                If row.ValidationValue(Fields.Grid_Columns.ExtensionTypeName) Is Nothing Then Return False
                If row.ValidationValue(Fields.Grid_Columns.ExtensionDueDay) < 0 Then Return False
                If row.ValidationValue(Fields.Grid_Columns.ExtensionDueYearOffset) < 0 Then Return False

                Return True

            End With
        End Function

#End Region

#Region "Data Actions"

        ''' <summary>
        ''' Saves the grid through the DataBinder, but only while the save button's current
        ''' permission is Enabled. A full success refreshes the whole screen; a partial one reloads
        ''' just the grid and reports the per-row errors.
        ''' </summary>
        Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)
            ' ********************************************************************************
            ' Save the Screen changes.
            ' ********************************************************************************
            Dim isSaveable As Boolean = True
            Dim isSaveSuccess As Boolean = True

            With _cfg.Fields

                If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                    If isSaveable Then

                        ' DataBinder.
                        If isSaveSuccess Then isSaveSuccess = _cfg.DataBinder.Grid_Save()

                        ' Show any errors that occurred.
                        If .Grid.HasError Then
                            ' For example, an ErrorCount of 2 gives "2 record(s) could not be
                            ' saved…". The message is cleared when there are no errors, so an old
                            ' message is not shown again.
                            .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                        Else
                            .Grid.SaveErrorMessage = Nothing
                        End If

                    End If

                    ' On full success, the whole-screen refresh resets filters, grid and
                    ' permissions. Partial success refreshes only the grid and then shows the
                    ' stored error message.
                    If isSaveable And isSaveSuccess Then
                        _cfg.Refresh()

                    ElseIf isSaveable Then
                        'Refresh just the grid as there has been a partial success.
                        _cfg.DataBinder.Refresh_Grid()
                        ' The message box shows the same text stored in SaveErrorMessage. The red
                        ' error icons then let the user inspect each failed row.
                        If .Grid.HasError Then
                            MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
                        End If
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Cancelling saves nothing. It relies on _cfg.Refresh to rebuild the screen, replacing the
        ''' current grid state.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            ' ********************************************************************************
            ' The Cancel button has been clicked.
            ' ********************************************************************************
            With _cfg.Fields
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' When focus leaves the grid while it is invalid, a current row that is still the grid's
        ''' new row is removed. Rows that already exist stay in place, invalid or not.
        ''' </summary>
        Friend Sub Grid_Leave(sender As Object, e As EventArgs)
            ' ********************************************************************************
            ' When the grid loses the focus and it is invalid then delete the row.
            ' ********************************************************************************
            With _cfg.Fields
                ' Both conditions are needed: a valid grid keeps every row, and an invalid one
                ' loses only its current new row.
                If Me.Grid_IsValid() = False AndAlso .Grid.CurrentRow IsNot Nothing Then
                    If .Grid.CurrentRow.IsNewRow Then
                        .Grid.DeleteCurrentRow()
                    End If
                End If
            End With

        End Sub

#End Region

    End Class

End Namespace
