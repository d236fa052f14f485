' Handles the user events of the QA-expectations list screen. The add and edit actions open the
' editor dialog and reload the screen afterwards. Shortcut keys are routed to the filter-panel
' buttons, and filter changes decide whether the Filter button may be used. Handlers work through
' the shared Configuration: they read controls from its Fields and call its Refresh,
' SelectFirstFilter or SetContentPanelVisibility. Filter state passes between handlers through
' Configuration.IsFilterButtonClicked and Grid_DATA.CacheItem, which the filter handlers set to
' Nothing. In the key and combo handlers, exceptions become an abort-and-close on the
' configuration, which is reported in Finally.
Imports System.Diagnostics.CodeAnalysis
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Forms
Imports TELRAREL.Common.Structures

Namespace QualityDesc.List
''' <summary>
''' Holds only the owning Configuration. Configuration.Initialise creates this object before the
''' Controller that wires its handlers, and handlers assume Fields and DataBinder already exist.
''' </summary>
<SuppressMessage("Microsoft.Maintainability", "CA1506: AvoidExcessiveClassCoupling")> Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#Region "ADDQUALITYDESCButton"
    Public Sub ADDQUALITYDESCBUTTON_Click(sender As Object, e As EventArgs)
        With _cfg
            With .Fields
                ' Seeds the editor with the two filter SelectedValue objects. Either may be
                ' Nothing after the filters are cleared.
                Dim returnValue As RalnoRo.WinForms.Layout.Screens.ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.QualityDesc.Editor.Configuration),
                                                                                                                           New TELRAREL.Main.Screens.QualityDesc.Editor.SpawnParameters() With {.JobTitleGroupID = _cfg.Fields.JobTitleGroupIDFilterComboBox.SelectedValue, .TeamRoleID = _cfg.Fields.TeamRoleIDFilterComboBox.SelectedValue})
                ' Only a plain cancel with no row-version validation skips the reload. Any other
                ' outcome reloads filters and grid through Configuration.Refresh.
                If returnValue.Result <> DialogResult.Cancel OrElse returnValue.HasRowVersionValidation Then _cfg.Refresh()
                ' A cancel with row-version validation does both: it refreshes and then reselects.
                If returnValue.Result = DialogResult.Cancel Then _cfg.SelectFirstFilter()
            End With
        End With
    End Sub
#End Region

#Region "Key Event"
    ''' <summary>
    ''' Handles shortcuts forwarded from Configuration.KeyDown. F4 highlights whichever filter-panel
    ''' toggle applies, Alt+F runs the filter and Alt+L clears the filters. Each runs only when that
    ''' button's current permission is Enabled. Other keys do nothing here.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                If e.KeyCode = Keys.F11 Then
                    ' Early exit as F11 may be consumed for other tasks for performance/responsiveness
                    Exit Sub
                End If

                'Validation to prevent Alt + C clicking cancel button or to filter using Alt + F from the grid
                If e.Alt And e.KeyCode = Keys.C Then Exit Sub

                If e.KeyCode = Keys.F4 Then
                    ' A zero-width expanded-filter column means the panel is collapsed, so the
                    ' expand button is highlighted; otherwise the collapse button is.
                    If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.F Then
                    ' The button is selected before its handler runs, so focus sits on it as after
                    ' a real click.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                        .Fields.FilterPanelFilterButton.Select()
                        ' Passes Nothing for sender and e; FilterButton_Click uses neither.
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.L Then
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
            End With

        Catch ex As ScreenDataException
            ' A ScreenDataException passes its parameter text and user message along; any other
            ' exception aborts with only the exception.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Whichever catch set the abort flag, the critical error is reported once here.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
#End Region

#Region "Tab - Grid"

#Region "Grid - Refresh"
    ''' <summary>
    ''' Configuration.Refresh calls this only when content is showing and the Grid tab is selected.
    ''' The grid is initialised on first use. Data is rebound before the screen finishes
    ''' initialising, when the grid is dirty, or when Grid_DATA is not valid.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

        'Ensure Grid is Initialised
        If Not (_cfg.Fields.Grid.IsInitialised) Then _cfg.Fields.Grid.Initialise()

        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() _
        Then
            _cfg.DataBinder.Refresh_Grid()
            ' Only a rebind sets the dependency permission to Enabled; a skipped rebind leaves it
            ' unchanged.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        End If

    End Sub
#End Region

#Region "Grid - Button Click"
    ''' <summary>
    ''' Dispatches grid cell buttons by name. Only GRID_EDITQUALITYDESCBUTTON is handled; any other
    ''' name does nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

        With _cfg
            With .Fields
                Select Case buttonName
                    Case "GRID_EDITQUALITYDESCBUTTON"

                        ' Rows without a QualityDescID value are ignored, so the editor never
                        ' opens without a record.
                        If row.Value(Fields.Grid_Columns.QualityDescID) Is Nothing Then Exit Sub
                        ' Opens the editor on the clicked row's record; the refresh rule that
                        ' follows matches the add button's.
                        Dim returnValue As RalnoRo.WinForms.Layout.Screens.ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.QualityDesc.Editor.Configuration),
                                                                                                                                   New TELRAREL.Main.Screens.QualityDesc.Editor.SpawnParameters() With {.QualityDescID = row.Value(Fields.Grid_Columns.QualityDescID)})
                        If returnValue.Result <> DialogResult.Cancel OrElse returnValue.HasRowVersionValidation Then _cfg.Refresh()
                        ' Note: Word of caution. This method refreshes the grid with the same data before you can select a row.
                End Select
            End With
        End With
    End Sub

    ''' <summary>
    ''' Treats a double-click as pressing the row's edit button. This happens only when that
    ''' button's permission is Enabled, or when it is Modal while the button is not a data action
    ''' and its permissions are not modal.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
        With _cfg
            With .Fields
                If Fields.Grid_Columns.EditQualityDescButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse
                    (Fields.Grid_Columns.EditQualityDescButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Modal AndAlso Not Fields.Grid_Columns.EditQualityDescButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditQualityDescButton.ControlPermissions.IsModal) Then
                    Grid_ButtonClick(sender, "GRID_EDITQUALITYDESCBUTTON", row)
                End If
            End With
        End With
    End Sub

#End Region

#End Region

#Region "Filter Pannel"

#Region "Filter Button"
    ''' <summary>
    ''' Marks the filter as applied and refreshes. Refresh still hides the content when
    ''' DataBinder.Filters_IsValid is False. Enter in either filter combo and Alt+F also reach this
    ''' handler.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)

        With _cfg
            With .Fields
                'Flush the Grid cache to prevent the Grid from being filled with the wrong data type
                ' if building different entities
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End With

    End Sub
#End Region

#Region "Clear Filter Button"
#Disable Warning CA1822
    ''' <summary>
    ''' Clears both combos and marks the filter not applied before refreshing. Once the screen is
    ''' initialised, Refresh therefore keeps the content panel hidden even when the cleared filters
    ''' are valid.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
        With _cfg
            With .Fields
                Grid_DATA.CacheItem = Nothing

                ' Reset spawn parameters to clear cell focus on grid
                _cfg.SpawnParameters = New SpawnParameters

                .TeamRoleIDFilterComboBox.SelectedValue = Nothing
                .JobTitleGroupIDFilterComboBox.SelectedValue = Nothing

                _cfg.IsFilterButtonClicked = False

                _cfg.Refresh()
            End With
        End With

    End Sub
#Enable Warning CA1822
#End Region

#Region "Collapse Filter Button"
#Disable Warning CA1822
    ''' <summary>
    ''' After collapsing, focus moves forward from the content panel's first child control, wrapping
    ''' if needed.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
        RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), System.Windows.Forms.TableLayoutPanel).Controls(0), True)
    End Sub
#Enable Warning CA1822
#End Region 'Also set the Panel Layout Layout Button Type : PanelButtonLayoutType.Collapse

#Region "Expand Filter Button"
#Disable Warning CA1822
    ''' <summary>
    ''' After expanding, focus goes to the first tab stop after the collapse button in the expanded
    ''' filter panel.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
        RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub
#Enable Warning CA1822
#End Region 'Also set the Panel Layout Layout Button Type : PanelButtonLayoutType.Expand

#Region "Filter Button Validation" ' Refresh the filter button status.
    ''' <summary>
    ''' Sets the Filter button's modal permission from the current filter validity and drops the
    ''' grid cache. Once the screen is initialised, it also marks the filter not applied and hides
    ''' the content, so the grid shown is never for other filter values. Before that point, only the
    ''' button state and the cache change.
    ''' </summary>
    Public Sub TeamRoleIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg
                With .Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then 'Triggered from within Intialise method.
                        _cfg.IsFilterButtonClicked = False

                        'Hides the content panel
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Same steps as the team role handler, applied when the job title group changes.
    ''' </summary>
    Public Sub JobTitleGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg
                With .Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then 'Triggered from within Intialise method.
                        _cfg.IsFilterButtonClicked = False

                        'Hides the content panel
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
#End Region

#End Region

End Class
End Namespace
