' Drives a change-log list screen: it reacts to keys, grid clicks, filter-panel buttons and
' filter-field changes by reading and writing the shared screen configuration held in _cfg. Filter
' edits only decide whether the Filter button is shown, and once the screen is initialised they
' hide the results. The Filter button validates the date range, marks the filter as applied and
' refreshes. Grid rows open an editor dialog or a file view, and the list is refreshed when an
' edit may have changed data. Event handlers that can fail route exceptions through
' SetAbortAndClose and then report a critical screen error.
Option Explicit On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports cs = RalnoRo.WinForms
Imports TELRAREL.Common.Structures

Namespace ChangeLog.List
    ''' <summary>
    ''' Holds no state of its own beyond the configuration. Every handler reads fields, permissions
    ''' and the data binder through _cfg, so one instance serves exactly one screen.
    ''' </summary>
    Public Class BusinessLogic
        ''' <summary>
        ''' Set once in the constructor. Handlers also reach back through _cfg.BusinessLogic, as
        ''' KeyDown does, so they depend on the configuration exposing this same instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
        ''' <summary>
        ''' Opens the tax return details screen for whatever TaxReturnID the list fields currently
        ''' hold, which may be the value last picked in the filter selector.
        ''' </summary>
        Public Sub EDITTAXRETURNBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(TaxReturn.Details.Configuration), New TaxReturn.Details.SpawnParameters() With {.TaxReturnID = _cfg.Fields.TaxReturnID}, False)
            End With
        End Sub
        ''' <summary>
        ''' Keyboard shortcuts for the screen. The branches are tested in order and at most one
        ''' runs, so F11 and Alt+C are taken first and deliberately do nothing.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F11 Then
                        Return
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        'exclude ALT + C as it prevents use of copy and paste
                    ElseIf e.KeyCode = Keys.F4 Then
                        ' A zero-width column for the expanded filter panel means the panel is
                        ' collapsed, so F4 points the user at the expand button, and otherwise at
                        ' the collapse button.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(cs.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.F AndAlso .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = cs.Security.PermissionType.Allow Then
                        .Fields.FilterPanelFilterButton.Select()
                        ' Calls the click handler directly, so the same date-range check and
                        ' refresh run as for a mouse click.
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    ElseIf e.Alt And e.KeyCode = Keys.L AndAlso .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = cs.Security.PermissionType.Allow Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                End With
            Catch cipdex As ScreenDataException
                _cfg.SetAbortAndClose(cipdex, cipdex.Message, cipdex.ParameterText, cipdex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ChangeLog\ChangeLog.List\BusinessLogic.vb", "KeyDown")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ChangeLog\ChangeLog.List\BusinessLogic.vb", "KeyDown")
            Finally
                ' The flag is checked whether or not an exception was caught here, so the critical
                ' error screen appears whenever the configuration is marked for abort and close.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Runs when the grid tab needs its data. The grid is initialised on first use. Its rows
        ''' are rebound only if the screen is not yet initialised, the grid is marked dirty, or
        ''' Grid_DATA reports itself invalid; otherwise the existing rows are kept.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()
                ' After a rebind the grid's dependency permission is set to Allow.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = cs.Security.PermissionType.Allow
            End If
        End Sub

        ''' <summary>
        ''' Dispatches grid button clicks by name. Names other than the two handled here do nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As cs.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_VIEWFILEREFBUTTON"
                        ' Opens the item referenced by the row's FileRefID column.
                        MainFormHelpers.ViewItem(row(.Grid_Columns.FileRefID))

                    Case "GRID_EDITCHANGELOGBUTTON"
                        ' Rows without a ChangeLogID do not open the editor.
                        If row(.Grid_Columns.ChangeLogID) IsNot Nothing Then
                            Dim result = App.MainForm.OpenDialog(GetType(ChangeLog.Editor.Configuration), New ChangeLog.Editor.SpawnParameters() With {.ChangeLogID = row(Fields.Grid_Columns.ChangeLogID)})
                            ' The list refreshes if the dialog was not cancelled. It also
                            ' refreshes after a cancel when the result reports row-version
                            ' validation. For example, Cancel with HasRowVersionValidation set to
                            ' True still refreshes.
                            If result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                                _cfg.Refresh()
                            End If
                        End If

                End Select
            End With
        End Sub
        ''' <summary>
        ''' A double-click acts as the edit button, but only where that button could be used. This
        ''' is the case when its permission is Allow, or when it is Tab and the button is neither a
        ''' data action nor modal.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As cs.Controls.Grids.GridRow)
            With _cfg.Fields
                If .Grid_Columns.EditChangeLogButton.ControlPermissions.CurrentPermissionType = cs.Security.PermissionType.Allow _
                    OrElse (.Grid_Columns.EditChangeLogButton.ControlPermissions.CurrentPermissionType = cs.Security.PermissionType.Tab AndAlso Not .Grid_Columns.EditChangeLogButton.IsDataAction AndAlso Not .Grid_Columns.EditChangeLogButton.ControlPermissions.IsModal) Then
                    Grid_ButtonClick(sender, "GRID_EDITCHANGELOGBUTTON", row)
                End If
            End With
        End Sub
        ''' <summary>
        ''' Validates the filters, then applies them. Each problem found is added to a list of
        ''' messages, and all of them are shown together in one box.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim interrogationList As New List(Of String)
                ' Both dates must be set for this check. For example, From 10 Mar and To 1 Mar
                ' produce the message and no refresh. Leaving either date empty skips the check.
                If .DateFromFilterDatePicker.Value.HasValue And .DateToFilterDatePicker.Value.HasValue _
                  AndAlso .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then
                    interrogationList.Add("'Date From' cannot be after 'Date To'")
                End If
                If interrogationList.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, interrogationList), False)
                    Return
                End If
                ' The cached grid item is discarded and the filter is marked as applied before the
                ' refresh, so the refresh runs against the new filter state.
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub
        ''' <summary>
        ''' Resets every filter to empty and replaces the spawn parameters with a new default
        ''' instance, so a tax return passed in when the screen opened no longer applies. The filter
        ''' is then marked as not applied and the screen refreshes.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.SpawnParameters = New SpawnParameters()
                ' The stored TaxReturnID and the text shown in the selector are cleared
                ' separately, because the selector shows a name rather than the ID.
                .TaxReturnID = Nothing
                .TaxReturnIDFilterSelector.Value = Nothing
                .ProcRootIDFilterComboBox.SelectedValue = Nothing
                .ChangeLogTypeIDFilterComboBox.SelectedValue = Nothing
                .AddedByUIDFilterComboBox.SelectedValue = Nothing
                .DateFromFilterDatePicker.Value = Nothing

                .DateToFilterDatePicker.Value = Nothing
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' After collapsing, focus moves on from the first control in the content panel.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' Assumes the content panel is found and is a TableLayoutPanel with at least one
            ' control; the cast and the index would throw otherwise.
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(cs.Constants.View.CONTENT_PANEL, Nothing), Windows.Forms.TableLayoutPanel).Controls(0), True)
        End Sub

        ''' <summary>
        ''' After expanding, focus goes to the first filter field.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' Opens the tax return selector with nothing preselected.
        ''' </summary>
        Public Sub TaxReturnIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim result = App.MainForm.OpenDialog(GetType(TaxReturn.Selector.Configuration), New TaxReturn.Selector.SpawnParameters() With {.TaxReturnID = Nothing})
                ' On any result other than Cancel, the chosen ID goes into the fields and its full
                ' name into the selector text. A cancel leaves the current filter unchanged.
                If result.Result <> Windows.Forms.DialogResult.Cancel Then
                    .TaxReturnID = CType(result.Fields, TaxReturn.Selector.Fields).TaxReturnID
                    .TaxReturnIDFilterSelector.Value = CType(result.Fields, TaxReturn.Selector.Fields).TaxReturnFullName
                End If
            End With
        End Sub
        ''' <summary>
        ''' Same pattern as the other filter-change handlers. The Filter button is shown or hidden
        ''' through Filters_IsValid, and the cached grid item is dropped.
        ''' </summary>
        Public Sub TaxReturnIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = cs.Security.PermissionType.Allow
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = cs.Security.PermissionType.Hide
                    End If
                    Grid_DATA.CacheItem = Nothing
                    ' Before initialisation these changes come from loading the screen, so the
                    ' results stay visible. After it, any edit marks the filter as not applied and
                    ' hides the content panel until Filter is pressed again.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch cipdex As ScreenDataException
                _cfg.SetAbortAndClose(cipdex, cipdex.Message, cipdex.ParameterText, cipdex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ChangeLog\ChangeLog.List\BusinessLogic.vb", "TaxReturnIDFilterSelector_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ChangeLog\ChangeLog.List\BusinessLogic.vb", "TaxReturnIDFilterSelector_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Same show/hide and reset logic as the tax return selector handler, triggered by a change
        ''' of the ProcRootID filter combo box.
        ''' </summary>
        Public Sub ProcRootIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = cs.Security.PermissionType.Allow
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = cs.Security.PermissionType.Hide
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch cipdex As ScreenDataException
                _cfg.SetAbortAndClose(cipdex, cipdex.Message, cipdex.ParameterText, cipdex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ChangeLog\ChangeLog.List\BusinessLogic.vb", "ProcRootIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ChangeLog\ChangeLog.List\BusinessLogic.vb", "ProcRootIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Same logic, triggered by a change of the change-log type filter.
        ''' </summary>
        Public Sub ChangeLogTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = cs.Security.PermissionType.Allow
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = cs.Security.PermissionType.Hide
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch cipdex As ScreenDataException
                _cfg.SetAbortAndClose(cipdex, cipdex.Message, cipdex.ParameterText, cipdex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ChangeLog\ChangeLog.List\BusinessLogic.vb", "ChangeLogTypeIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ChangeLog\ChangeLog.List\BusinessLogic.vb", "ChangeLogTypeIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Same logic, triggered by a change of the added-by user filter.
        ''' </summary>
        Public Sub AddedByUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = cs.Security.PermissionType.Allow
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = cs.Security.PermissionType.Hide
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch cipdex As ScreenDataException
                _cfg.SetAbortAndClose(cipdex, cipdex.Message, cipdex.ParameterText, cipdex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ChangeLog\ChangeLog.List\BusinessLogic.vb", "AddedByUIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ChangeLog\ChangeLog.List\BusinessLogic.vb", "AddedByUIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Same logic, triggered by a change of Date From. The From/To ordering is checked only
        ''' when Filter is pressed, not here.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = cs.Security.PermissionType.Allow
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = cs.Security.PermissionType.Hide
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch cipdex As ScreenDataException
                _cfg.SetAbortAndClose(cipdex, cipdex.Message, cipdex.ParameterText, cipdex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ChangeLog\ChangeLog.List\BusinessLogic.vb", "DateFromFilterDatePicker_ValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ChangeLog\ChangeLog.List\BusinessLogic.vb", "DateFromFilterDatePicker_ValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Same logic, triggered by a change of Date To.
        ''' </summary>
        Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = cs.Security.PermissionType.Allow
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = cs.Security.PermissionType.Hide
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch cipdex As ScreenDataException
                _cfg.SetAbortAndClose(cipdex, cipdex.Message, cipdex.ParameterText, cipdex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ChangeLog\ChangeLog.List\BusinessLogic.vb", "DateToFilterDatePicker_ValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ChangeLog\ChangeLog.List\BusinessLogic.vb", "DateToFilterDatePicker_ValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' When focus leaves Date From, a value outside the picker's MinValue to MaxValue range is
        ''' reported and cleared. An empty value is left alone.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
                    ' The limit is formatted as day, short month name and four-digit year in the
                    ' message.
                    MessageBoxHelper.ShowOK($"'Date From' cannot be before {.DateFromFilterDatePicker.MinValue:dd MMM yyyy}", False)
                    .DateFromFilterDatePicker.Value = Nothing
                End If
                ' Runs after the first check. If the value was already cleared for being too
                ' early, HasValue is False and this check is skipped.
                If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK($"'Date From' cannot be after {.DateFromFilterDatePicker.MaxValue:dd MMM yyyy}", False)
                    .DateFromFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub
        ''' <summary>
        ''' Same range check as Date From, applied to the Date To picker with its own MinValue and
        ''' MaxValue.
        ''' </summary>
        Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK($"'Date To' cannot be before {.DateToFilterDatePicker.MinValue:dd MMM yyyy}", False)
                    .DateToFilterDatePicker.Value = Nothing
                End If
                If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK($"'Date To' cannot be after {.DateToFilterDatePicker.MaxValue:dd MMM yyyy}", False)
                    .DateToFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub
    End Class
End Namespace
