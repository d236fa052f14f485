' Event logic for a project list screen whose filter panel narrows a grid, with Excel export, row
' drill-down into detail screens and keyboard shortcuts. Every handler works through the one
' Configuration held in _cfg, reaching its Fields, DataBinder and screen flags. Editing any filter
' clears Grid_DATA.CacheItem, hides the content panel once the screen is initialised, and calls
' RefreshState. RefreshState rebuilds State from that cache and resets and applies the permissions
' of the export button and grid tab. The Filter button sets IsFilterButtonClicked and calls
' _cfg.Refresh, and RefreshGrids_GridTab reloads the grid through the DataBinder only when the
' screen or grid needs it.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Base

Namespace Project_Fileholder.List
Public Class BusinessLogic

#Region "DECLARATIONS"

    ''' <summary>
    ''' Set once by the constructor and never replaced, so one BusinessLogic instance serves one
    ''' screen configuration. No handler checks it for Nothing before using it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration = Nothing

    ''' <summary>
    ''' The State from the last RefreshState call. It is Nothing until RefreshState first runs, and
    ''' CurrentState returns this field without recomputing it.
    ''' </summary>
    Private _currentState As State = Nothing

#Region "TRIGGERS"

#End Region

#End Region

#Region "CONSTRUCTOR"

    ''' <summary>
    ''' Initialise the business logic
    ''' </summary>
    ''' <param name="config"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal config As Configuration)

        ' Every handler dereferences this reference directly, including in its Finally block.
        _cfg = config

    End Sub

#End Region

#Region "FIELDS_CLICK_BEHAVIOUR"

#Region "REPORT"

    ''' <summary>
    ''' Exports the grid's criteria as read now from the filter controls, not the criteria of the
    ''' last Filter click, so unapplied edits reach the report. Errors are logged and shown in a
    ''' message box, and unlike the other handlers the screen is never aborted.
    ''' </summary>
    Public Sub ExportReportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        With _cfg.Fields

            Try

                ' The arguments are positional: assigned-to user, client ID, workflow status, tax
                ' authority, project type and project status. Any change to the report
                ' constructor's parameter order must be matched here.
                Dim helper = New RalnoRo.Reporting.Helpers.ReportHelper( _
                    New TELRAREL.Common.Reports.ToDoList.Excel.Report(.AssignedToUIDFilterComboBox.SelectedValue, .ClientID, .FilterWorkflowStatusIDFilterComboBox.SelectedValue, .TaxAuthorityIDFilterComboBox.SelectedValue, .ProjectTypeIDFilterComboBox.SelectedValue, .ProjectStatusIDFilterComboBox.SelectedValue))

                ' A failed open is reported through a False return and ErrorMessage rather than an
                ' exception, so it needs its own message box.
                If helper.OpenAsExcel() = False Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(helper.ErrorMessage)
                End If

            Catch ex As TELRAREL.Common.Structures.CacheItemException

                ' This catch must stay before the general one, because VB runs the first Catch
                ' whose type matches and Exception would otherwise take it. Its user message is
                ' shown as it stands.
                MainForm.LogCustomMethodException(ex)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                Exit Sub

            Catch ex As Exception

                MainForm.LogCustomMethodException(ex)
                ' The text shows as "An error occurred while exporting the report:", then two line
                ' breaks, then the exception message.
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("{0} exporting the report:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message))
                Exit Sub

            End Try

        End With

    End Sub

#End Region

#End Region

#Region "SCREEN_WIDE EVENTS"

    ''' <summary>
    ''' Screen-wide key handling. Each recognised combination ends in Exit Sub, so at most one
    ''' action runs per key press, and F11 and Alt+C do nothing in this method. In "e.Alt And
    ''' e.KeyCode = Keys.C" the comparison binds tighter than And, so it reads as Alt held and key
    ''' equal to C.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)

        Try

            With _cfg

                'Tells the screen to refresh on F11//////////////////////////////
                If (e.KeyCode = Keys.F11) Then
                    Exit Sub
                End If

                'Tells control to constrain the cell editor on ALT + C/////////
                If (e.Alt And e.KeyCode = Keys.C) Then
                    Exit Sub
                End If

                If (e.KeyCode = Keys.F4) Then

                    ' A zero width for the expanded filter panel's column means the panel is
                    ' collapsed, so F4 picks the expand button; any other width picks the collapse
                    ' button.
                    If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If

                    Exit Sub
                End If

                If (e.Alt And e.KeyCode = Keys.F) Then

                    ' Alt+F acts only when the Filter button is EnabledReadWrite, the same
                    ' condition that allows a click. Focus moves to the button first, and the
                    ' click handler ignores its sender and e, so passing Nothing is enough.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledReadWrite Then
                        .Fields.FilterPanelFilterButton.Select()
                        FilterButton_Click(Nothing, Nothing)
                    End If

                    Exit Sub
                End If

                If (e.Alt And e.KeyCode = Keys.L) Then

                    ' Alt+L follows the same rule for the Clear button and runs the clear routine
                    ' only when that button may be used.
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledReadWrite Then
                        .Fields.FilterPanelClearButton.Select()
                        ClearFilterButton_Click(Nothing, Nothing)
                    End If

                    Exit Sub
                End If

            End With

        Catch ex As TELRAREL.Common.Structures.ScreenDataException

            ' ScreenDataException carries its parameter text and user message into the abort
            ' record; any other exception is recorded with no extra detail.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            If _cfg.IsAbortAndClose Then
                ' Finally also runs after the Exit Sub paths, so the abort flag is checked
                ' whatever way the method leaves.
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

#End Region

#Region "EVENTS"

#End Region

#Region "FILTER_PANEL_RESULT_EVENTS"


#End Region

#Region "FILTER EVENTS"

#Region "GRID_TAB"

    ''' <summary>
    ''' Manages the workflow of the refresh grid process
    ''' </summary>
    ''' <remarks>May override as appropriate on individual screens</remarks>
    Public Sub RefreshGrids_GridTab(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' The grid is initialised lazily, the first time the grid tab refreshes.
        If _cfg.Fields.Grid.IsInitialised = False Then
            _cfg.Fields.Grid.Initialise()
        End If

        ' Reloads when any of three conditions holds: the screen is not yet initialised, the grid
        ' is marked dirty, or the grid data is not valid. For example, an initialised screen with
        ' a clean grid and valid data keeps its current rows and skips the permission change too.
        If _cfg.IsInitialised = False OrElse _cfg.Fields.Grid.IsDirty OrElse Grid_DATA.IsValid = False Then
            _cfg.DataBinder.Refresh_Grid()
            'Control is always on
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledReadWrite
        End If

    End Sub

#Region "GRID"


#End Region

#Region "GRID_ROW"

    ''' <summary>
    ''' Dispatches on the clicked column button's name: each edit button opens its detail screen
    ''' with the ID from the same row. A name that matches neither case does nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As GridRow)

        With _cfg.Fields

            Select Case buttonName

                Case Fields.Grid_Columns.EditLegacyProjectButton.Name

                    ' A row with no legacy project ID has nothing to open, so the click is
                    ' ignored.
                    If IsNothing(row.Value(Fields.Grid_Columns.LegacyProjectID)) Then
                        Exit Sub
                    End If

                    RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.LegacyProject.Details.Configuration), _
                        New TELRAREL.Main.Screens.LegacyProject.Details.SpawnParameters With { _
                        .LegacyProjectID = row.Value(Fields.Grid_Columns.LegacyProjectID) _
                    })

                Case Fields.Grid_Columns.EditProjectButton.Name

                    ' Likewise, a row without a ProjectID does nothing.
                    If IsNothing(row.Value(Fields.Grid_Columns.ProjectID)) Then
                        Exit Sub
                    End If

                    RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.Project.Details.Configuration), _
                        New TELRAREL.Main.Screens.Project.Details.SpawnParameters With { _
                        .ProjectID = row.Value(Fields.Grid_Columns.ProjectID) _
                    })

            End Select

        End With

    End Sub

    ''' <summary>
    ''' Double-click reuses the Edit Project button's path. AndAlso binds tighter than OrElse, so
    ''' EnabledReadWrite alone is enough, while EnabledReadOnly also needs IsDataAction False and
    ''' IsModal False. For example, ReadOnly with IsModal True opens nothing, and so does Disabled.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(ByVal sender As System.Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

        With _cfg.Fields

            If Fields.Grid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledReadWrite OrElse _
                Fields.Grid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledReadOnly AndAlso _
                Fields.Grid_Columns.EditProjectButton.IsDataAction = False AndAlso _
                Fields.Grid_Columns.EditProjectButton.ControlPermissions.IsModal = False Then

                ' The call goes through Grid_ButtonClick, so its null ProjectID check also covers
                ' double-clicks.
                Grid_ButtonClick(sender, Fields.Grid_Columns.EditProjectButton.Name, row)

            End If

        End With

    End Sub


#End Region

#End Region

#Region "FILTER TAB"

    ''' <summary>
    ''' Applies the filters. The cache is cleared and IsFilterButtonClicked set before _cfg.Refresh,
    ''' so the refresh sees the filtered state with no cached rows. KeyDown also calls this for
    ''' Alt+F.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        With _cfg.Fields

            'Cache + Grid
            Grid_DATA.CacheItem = Nothing
            ' ClearFilterButton_Click and every filter-changed handler (once the screen is
            ' initialised) set this back to False.
            _cfg.IsFilterButtonClicked = True

            'Refresh screen layout and state
            _cfg.Refresh()

        End With

    End Sub

    ''' <summary>
    ''' Restores the default criteria: a fresh SpawnParameters, assigned-to set to the current user,
    ''' workflow status -1, and the other filters emptied. It then marks the filter unapplied and
    ''' refreshes the screen.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        With _cfg.Fields

            'Cache
            Grid_DATA.CacheItem = Nothing

            'Filters
            _cfg.SpawnParameters = New SpawnParameters

            'Filters - Controls
            .AssignedToUIDFilterComboBox.SelectedValue = WFSV.CurrentUser.UserID
            ' The client filter lives in two places, the ClientID field and the selector's
            ' displayed value. Both are cleared together, just as the selector dialog handler sets
            ' both.
            .ClientID = Nothing
            .ClientIDFilterSelector.Value = Nothing
            ' Workflow status is reset to -1, not Nothing like the other combo boxes.
            .FilterWorkflowStatusIDFilterComboBox.SelectedValue = -1
            .TaxAuthorityIDFilterComboBox.SelectedValue = Nothing
            .ProjectTypeIDFilterComboBox.SelectedValue = Nothing
            .ProjectStatusIDFilterComboBox.SelectedValue = Nothing

            'Other Controls
            _cfg.IsFilterButtonClicked = False

            'Refresh screen layout and state
            _cfg.Refresh()

        End With

    End Sub

    Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' After collapsing, focus moves into the content panel. The code assumes FindPanelById
        ' returns a TableLayoutPanel with at least one child; otherwise the cast or Controls(0)
        ' throws, and nothing here catches it.
        RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

        'Focus behaviour
        Dim targetPanel = CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), System.Windows.Forms.TableLayoutPanel)
        _cfg.SelectNextControl(targetPanel.Controls(0), True) 'Control on screen

    End Sub

    Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' After expanding, focus goes to the first filter control.
        RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

        'Focus behaviour
        _cfg.SelectFirstFilter() 'Label 

    End Sub

#End Region

#End Region

#Region "FILTER PANEL"

    '''<summary>
    '''Client Selector
    '''</summary>
    '''<remarks></remarks>
    Public Sub ClientIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Opens the client selector dialog with no client preselected.
        With _cfg.Fields
            Dim result = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.Client.Selector.Configuration), _
                New TELRAREL.Main.Screens.Client.Selector.SpawnParameters With _
                {.ClientID = Nothing}
                )
            ' Only Cancel counts as "no choice"; any other dialog result copies the client ID and
            ' name back. The casts assume the dialog's Fields is the selector's Fields type.
            If result.Result <> DialogResult.Cancel Then
                'Populate controls
                .ClientID = CType(result.Fields, TELRAREL.Main.Screens.Client.Selector.Fields).ClientID
                .ClientIDFilterSelector.Value = CType(result.Fields, TELRAREL.Main.Screens.Client.Selector.Fields).ClientName
            End If
        End With
    End Sub

#Region "FILTER_CRITERIA_CHANGED"

    ''' <summary>
    ''' Shared pattern for filter changes. Filter button enablement is recomputed from
    ''' DataBinder.Filters_IsValid and the grid cache is cleared. An initialised screen is then
    ''' marked unfiltered with its content hidden, and RefreshState runs. Because the cache is now
    ''' Nothing, the new State has no grid data and Export is disabled until the next load.
    ''' </summary>
    Public Sub AssignedToUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                'Flag control
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledReadWrite
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Mark the grid cache entity as "dirty"
                Grid_DATA.CacheItem = Nothing

                'Set screen in a "dirty state" if the screen has been initialised
                If _cfg.IsInitialised Then

                    'Flag Screen as ready to filter
                    _cfg.IsFilterButtonClicked = False

                    'Hide the grid + reset for refresh
                    _cfg.SetContentPanelVisibility(False)

                End If

                'Update State
                RefreshState()

            End With

        Catch ex As TELRAREL.Common.Structures.ScreenDataException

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
    ''' Follows the same steps as the other filter-change handlers, for edits to the client
    ''' selector's text.
    ''' </summary>
    Public Sub ClientIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                'Flag control
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledReadWrite
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Mark the grid cache entity as "dirty"
                Grid_DATA.CacheItem = Nothing

                'Set screen in a "dirty state" if the screen has been initialised
                If _cfg.IsInitialised Then

                    'Flag Screen as ready to filter
                    _cfg.IsFilterButtonClicked = False

                    'Hide the grid + reset for refresh
                    _cfg.SetContentPanelVisibility(False)

                End If

                'Update State
                RefreshState()

            End With

        Catch ex As TELRAREL.Common.Structures.ScreenDataException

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
    ''' Follows the same filter-change steps for the workflow status combo box.
    ''' </summary>
    Public Sub FilterWorkflowStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                'Flag control
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledReadWrite
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Mark the grid cache entity as "dirty"
                Grid_DATA.CacheItem = Nothing

                'Set screen in a "dirty state" if the screen has been initialised
                If _cfg.IsInitialised Then

                    'Flag Screen as ready to filter
                    _cfg.IsFilterButtonClicked = False

                    'Hide the grid + reset for refresh
                    _cfg.SetContentPanelVisibility(False)

                End If

                'Update State
                RefreshState()

            End With

        Catch ex As TELRAREL.Common.Structures.ScreenDataException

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
    ''' Tax authority drives the project type list. The project type selection is reset, then the
    ''' list is either reloaded for the new authority or cleared, before the shared filter-change
    ''' steps.
    ''' </summary>
    Public Sub TaxAuthorityIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                'Flag control
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledReadWrite
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Refresh dependency
                .ProjectTypeIDFilterComboBox.SelectedValue = Nothing

                ' With an authority chosen, the project type list is fetched for that authority,
                ' passed as the third argument with the first two omitted. With none chosen, the
                ' list is emptied and the combo box becomes read-only.
                If .TaxAuthorityIDFilterComboBox.SelectedValue.HasValue Then

                    FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM = TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectType_SimpleList.Get(, , .TaxAuthorityIDFilterComboBox.SelectedValue)
                    ' A failed fetch becomes a ScreenDataException built from the cache item. The
                    ' catch below turns it into an abort of the screen.
                    If Not FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM)

                    ' Events are suppressed while the combo box is repopulated, so filling the
                    ' list does not run the change handlers. The flag is set back to False
                    ' straight after.
                    WFSV.IsSuppressEvents = True
                    .ProjectTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.ProjectType_SimpleList.Fields.PROJECTTYPEID, TELRAREL.Common.DAL.Silos.ProjectType_SimpleList.Fields.PROJECTTYPECODE)
                    WFSV.IsSuppressEvents = False

                    ' The project type combo box becomes editable only once a list exists for the
                    ' chosen authority.
                    .ProjectTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.EnabledReadWrite

                Else

                    ' With no authority, the old list is removed so no project type from an
                    ' earlier authority stays selectable.
                    .ProjectTypeIDFilterComboBox.Clear()
                    .ProjectTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.EnabledReadOnly

                End If

                'Mark the grid cache entity as "dirty"
                Grid_DATA.CacheItem = Nothing

                'Set screen in a "dirty state" if the screen has been initialised
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False 'Flag Screen as ready to filter
                    _cfg.SetContentPanelVisibility(False) 'Hide the grid + reset for refresh
                End If

                'Update State
                RefreshState()

            End With

        Catch ex As TELRAREL.Common.Structures.ScreenDataException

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
    ''' Follows the same filter-change steps for the project type combo box.
    ''' </summary>
    Public Sub ProjectTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                'Flag control
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledReadWrite
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Mark the grid cache entity as "dirty"
                Grid_DATA.CacheItem = Nothing

                'Set screen in a "dirty state" if the screen has been initialised
                If _cfg.IsInitialised Then

                    'Flag Screen as ready to filter
                    _cfg.IsFilterButtonClicked = False

                    'Hide the grid + reset for refresh
                    _cfg.SetContentPanelVisibility(False)

                End If

                'Update State
                RefreshState()

            End With

        Catch ex As TELRAREL.Common.Structures.ScreenDataException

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
    ''' Follows the same filter-change steps for the project status combo box.
    ''' </summary>
    Public Sub ProjectStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                'Flag control
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledReadWrite
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Mark the grid cache entity as "dirty"
                Grid_DATA.CacheItem = Nothing

                'Set screen in a "dirty state" if the screen has been initialised
                If _cfg.IsInitialised Then

                    'Flag Screen as ready to filter
                    _cfg.IsFilterButtonClicked = False

                    'Hide the grid + reset for refresh
                    _cfg.SetContentPanelVisibility(False)

                End If

                'Update State
                RefreshState()

            End With

        Catch ex As TELRAREL.Common.Structures.ScreenDataException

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

#End Region

#Region "STATE_MANAGEMENT"

    ''' <summary>
    ''' Builds State from one Boolean that is True when Grid_DATA.CacheItem is Nothing or its Data
    ''' is empty by GeneralHelpers.IsEmpty. So a cleared cache and a load that returned no rows
    ''' count the same.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields

            Return New State( _
            Grid_DATA.CacheItem Is Nothing OrElse TELRAREL.Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data) _
            )

        End With

    End Function

    ''' <summary>
    ''' Returns the cached state without recomputing it, so callers needing current data should run
    ''' RefreshState first.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' Control permissions are rebuilt in a fixed order: reset, add state rules, then apply.
    ''' Resetting first stops a Disabled set under an earlier empty state from sticking after data
    ''' arrives. For example, when the cache holds rows, HasNoGridData is False and Export only gets
    ''' reset and applied.
    ''' </summary>
    Public Sub RefreshState()

        Try

            With _cfg.Fields

                'Load the state
                _currentState = GetState()

                'Reset controls to permission type
                .GridTab.ControlPermissions.ResetState()
                ' GridTab gets no state-specific rule; it is only reset and re-applied alongside
                ' the export button.
                .ExportReportButton.ControlPermissions.ResetState()

                'Set control state
                If _currentState.HasNoGridData Then
                    ' Export needs data, so with no grid data the state layer disables it on top
                    ' of the other permission layers.
                    .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If

                'Set new permission state
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As TELRAREL.Common.Structures.ScreenDataException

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

End Class
End Namespace
