' Handles user actions for a list screen of at-risk projects: keyboard shortcuts, filter-panel
' buttons, filter control changes, grid refresh and grid row actions, all through one shared
' Configuration. Changing a filter marks the cached grid data stale and, once the screen is
' initialised, hides the content panel until the filter button is pressed again. The filter button
' sets IsFilterButtonClicked and calls Refresh, while the clear button resets the spawn parameters
' and filter controls and refreshes with the flag off. Grid row actions open the project details
' screen for the row's ProjectID.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Main.Screens.Client.Selector
Imports TELRAREL.Main.Screens.Project.Details
Imports RalnoRo.WinForms.Layout.Screens


Namespace Project_AtRisk.List
    Public Class BusinessLogic
        ''' <summary>
        ''' The screen's Configuration, holding its fields, data binder, flags and windows; each
        ''' handler reads and changes screen state only through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    ' F11 and Alt+C return at once and are handled nowhere in this class. VB
                    ' evaluates the comparison before the non-short-circuit Boolean And, so the
                    ' test reads e.Alt And (KeyCode = C).
                    If e.KeyCode = System.Windows.Forms.Keys.F11 Then Exit Sub
                    If e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then Exit Sub
                    ' F4 highlights whichever filter-panel button matches the panel's current
                    ' state. A zero-width expanded-filter column means the panel is collapsed, so
                    ' the expand button is highlighted, otherwise the collapse button.
                    If e.KeyCode = System.Windows.Forms.Keys.F4 Then
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    End If
                    If e.Alt And e.KeyCode = System.Windows.Forms.Keys.F Then
                        ' Alt+F runs the filter only while the filter button's current permission
                        ' is Enabled. The click handler ignores its arguments, so passing Nothing
                        ' for both is acceptable.
                        If CType(.Fields.FilterPanelFilterButton, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                    If e.Alt And e.KeyCode = System.Windows.Forms.Keys.L Then
                        ' Alt+L follows the same permission check, using the clear button.
                        If CType(.Fields.FilterPanelClearButton, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch dex As ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Finally runs even when nothing was thrown, so an abort flag set earlier also
                ' reaches ScreenCriticalError here.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Initialises the grid on first use, then reloads it only if the screen is not yet
        ''' initialised, the grid is dirty or the cached data is invalid. After a reload the grid's
        ''' dependency permission is set to Enabled.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub

        ''' <summary>
        ''' Only "GRID_EDITPROJECTBUTTON" is acted on, and other button names do nothing. A row with
        ''' no ProjectID opens no screen.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_EDITPROJECTBUTTON"
                        If row.Value(Fields.Grid_Columns.ProjectID) IsNot Nothing Then
                            App.MainForm.OpenScreen(GetType(Screens.Project.Details.Configuration), New Screens.Project.Details.SpawnParameters With {
                                                    .ProjectID = row.Value(Fields.Grid_Columns.ProjectID)
                                                    })
                        End If
                End Select
            End With
        End Sub

        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
            With _cfg.Fields
                ' A double-click behaves like the edit button when that button is Enabled, or when
                ' it is Disabled but neither a data action nor modal. For example, Disabled with
                ' IsDataAction False and IsModal False opens the project, while any other
                ' permission type does nothing.
                If Fields.Grid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
                        (Fields.Grid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = PermissionType.Disabled AndAlso Not Fields.Grid_Columns.EditProjectButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditProjectButton.ControlPermissions.IsModal) Then
                    Grid_ButtonClick(sender, "GRID_EDITPROJECTBUTTON", row)
                End If
            End With
        End Sub

        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' Clearing the cache before Refresh makes the grid reload with the current filters
                ' instead of reusing the earlier result.
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' New spawn parameters drop any filter values the screen was opened with, so
                ' Refresh does not apply them again.
                _cfg.SpawnParameters = New SpawnParameters()

                .AssignedToUIDFilterComboBox.SelectedValue = Nothing
                ' ClientID is held separately from the selector's displayed text, so both must be
                ' cleared.
                .ClientID = Nothing
                .ClientIDFilterSelector.Value = Nothing
                .TaxAuthorityIDFilterComboBox.SelectedValue = Nothing
                .ProjectTypeIDFilterComboBox.SelectedValue = Nothing

                ' The flag is reset after the controls are cleared, so Refresh runs with it False.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' Moves focus to the first control in the content panel. The cast requires that panel
            ' to be a TableLayoutPanel with at least one control.
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), System.Windows.Forms.TableLayoutPanel).Controls(0), True)
        End Sub

        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        Public Sub ClientIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' Opens the client selector with no preselected client. Any result other than
                ' Cancel copies the chosen ID and display name into the filter, and Cancel leaves
                ' the current filter unchanged.
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Client.Selector.Configuration),
                                              New Screens.Client.Selector.SpawnParameters With {
                                                  .ClientID = Nothing
                                              })
                If result.Result <> System.Windows.Forms.DialogResult.Cancel Then
                    .ClientID = CType(result.Fields, Screens.Client.Selector.Fields).ClientID
                    .ClientIDFilterSelector.Value = CType(result.Fields, Screens.Client.Selector.Fields).ClientName
                End If
            End With
        End Sub

        Public Sub AssignedToUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' The filter button's modal permission follows the validity of all filters:
                    ' Enabled when they are valid, Preview otherwise.
                    If _cfg.DataBinder.Filters_IsValid Then CType(.FilterPanelFilterButton, BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Enabled Else CType(.FilterPanelFilterButton, BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Preview

                    ' Any filter change makes the cached grid data stale.
                    Grid_DATA.CacheItem = Nothing
                    ' While the screen is still initialising, filter values may be set without
                    ' hiding the content panel or resetting the filter-clicked flag. After that,
                    ' the grid stays hidden until the filter button is pressed again.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch dex As ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same steps as the assigned-to change handler, triggered by the client selector's text.
        ''' </summary>
        Public Sub ClientIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then CType(.FilterPanelFilterButton, BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Enabled Else CType(.FilterPanelFilterButton, BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Preview

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch dex As ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same steps as the assigned-to change handler, for the tax authority filter.
        ''' </summary>
        Public Sub TaxAuthorityIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then CType(.FilterPanelFilterButton, BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Enabled Else CType(.FilterPanelFilterButton, BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Preview

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch dex As ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same steps as the assigned-to change handler, for the project type filter.
        ''' </summary>
        Public Sub ProjectTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then CType(.FilterPanelFilterButton, BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Enabled Else CType(.FilterPanelFilterButton, BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Preview

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch dex As ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
    End Class
End Namespace
