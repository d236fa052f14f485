' Drives the project list screen by reacting to toolbar buttons, filter-panel controls, grid row
' actions and shortcut keys, and keeps the export button and grid tab permissions in step with
' whether grid data is cached. All screen state lives in the shared Configuration and its Fields,
' plus the Grid_DATA and FILTER_PANEL_DATA caches; the handlers read and set these and ask the
' configuration to Refresh. Each filter change follows one path: decide whether the Filter button
' may be used, drop the cached grid data, hide the results once the screen is initialised, then
' call RefreshState. New results are requested only from FilterButton_Click and
' ClearFilterButton_Click, or from the copy dialog and grid tab handlers. Failures in the guarded
' handlers mark the screen for abort and then raise a critical screen error.
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Screens
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports Security = RalnoRo.WinForms.Security

Namespace Project.List

    ''' <summary>
    ''' Event handlers for the project list screen. Each one works through the Configuration given
    ''' to the constructor, and the class keeps no screen data of its own beyond the last computed
    ''' State.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Screen configuration that supplies Fields, DataBinder, SpawnParameters and the refresh,
        ''' focus and abort helpers used below. It is fixed for the life of this object.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Result of the last GetState call. It is replaced on each RefreshState and exposed
        ''' through CurrentState.
        ''' </summary>
        Private _currentState As State

#Region " Constructor "

        ''' <summary>
        ''' Only stores the configuration. No control is read or changed until a handler runs.
        ''' </summary>
        Public Sub New(config As Configuration)

            _cfg = config

        End Sub
#End Region

#Region " Bus Log By Control "

        ''' <summary>
        ''' Opens the project editor as a dialog for the client currently set in Fields.ClientID. If
        ''' the dialog is not cancelled and its Fields carry a ProjectID, the details screen for
        ''' that project opens. The list itself is not refreshed here.
        ''' </summary>
        Public Sub ADDPROJECTBUTTON_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields

                Dim dialogResult As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Project.Editor.Configuration), _
                                New Screens.Project.Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID})
                With DirectCast(dialogResult.Fields, Screens.Project.Editor.Fields)
                    If dialogResult.Result <> Windows.Forms.DialogResult.Cancel Then
                        ' A non-cancel result without a ProjectID opens nothing, so the editor has
                        ' to set ProjectID for the details screen to appear.
                        If .ProjectID.HasValue Then
                            My.Forms.MainForm.OpenScreen(GetType(Screens.Project.Details.Configuration), _
                                    New Screens.Project.Details.SpawnParameters With {.ProjectID = DirectCast(dialogResult.Fields, Screens.Project.Editor.Fields).ProjectID}, False)
                        End If
                    End If
                End With

            End With

        End Sub
        ''' <summary>
        ''' Opens the copy-project editor for the current client. The list is refreshed when the
        ''' dialog was not cancelled or when it reported row-version validation. Focus returns to
        ''' the first filter on cancel. A cancelled dialog that also reported row-version validation
        ''' does both, refreshing first and then moving focus.
        ''' </summary>
        Public Sub ADDPROJECT_COPYBUTTON_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields

                Dim dialogResult As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Project_Copy.Editor.Configuration), _
                                New Project_Copy.Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID})
                If dialogResult.Result <> Windows.Forms.DialogResult.Cancel OrElse dialogResult.HasRowVersionValidation Then
                    _cfg.Refresh()
                End If
                If dialogResult.Result = Windows.Forms.DialogResult.Cancel Then
                    _cfg.SelectFirstFilter()
                End If

            End With

        End Sub

#End Region

#Region " Export Report Button "

        ''' <summary>
        ''' Exports an Excel report built from the filter controls as they stand at click time.
        ''' After any filter change, RefreshState has already marked this button StaticReadOnly
        ''' until grid data is cached again.
        ''' </summary>
        Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                Try

                    ' Arguments are positional and must stay in the order the Report constructor
                    ' takes them. ClientID comes from Fields, where the client selector dialog
                    ' stores it, not from a combo box.
                    Dim reporter As New Common.Reports.Project.Excel.Report(.TaxContactUIDFilterComboBox.SelectedValue,
                                                                        .AdminUIDFilterComboBox.SelectedValue,
                                                                        .ClientID,
                                                                        .FilterWorkflowStatusIDFilterComboBox.SelectedValue,
                                                                        .FilterTaxYearFilterComboBox.SelectedValue,
                                                                        .TaxAuthorityIDFilterComboBox.SelectedValue,
                                                                        .ProjectTypeIDFilterComboBox.SelectedValue,
                                                                        .HasNoParentProjectFilterCheckBox.IsChecked,
                                                                        .OfficeIDFilterComboBox.SelectedValue,
                                                                        .ProjectComplexityIDFilterComboBox.SelectedValue,
                                                                        .AssignedToUIDFilterComboBox.SelectedValue,
                                                                        .TeamMemberUIDFilterComboBox.SelectedValue,
                                                                        .ProjectStatusIDFilterComboBox.SelectedValue,
                                                                        .CompletedDateFromFilterDatePicker.Value,
                                                                        .CompletedDateToFilterDatePicker.Value)

                    With New RalnoRo.Reporting.Helpers.ReportHelper(reporter)
                        ' OpenAsExcel reports failure by returning False and exposing
                        ' ErrorMessage, which is shown to the user. No exception is raised for
                        ' that case.
                        If Not .OpenAsExcel(Nothing, Nothing) Then
                            MessageBoxHelper.ShowOK(.ErrorMessage)
                        End If
                    End With

                Catch error_ As Structures.CacheItemException
                    ' A CacheItemException carries a message meant for the user, so it is shown as
                    ' it is. Unlike most handlers here, export failures leave the screen open
                    ' instead of marking it for abort.
                    MainForm.LogCustomMethodException(error_)
                    MessageBoxHelper.ShowOK(error_.UserErrorMessage)
                    Return

                Catch error_ As System.Exception
                    ' Any other exception is logged and shown with a fixed prefix: "An error
                    ' occurred while exporting the report:", then two line breaks, then the
                    ' exception message.
                    MainForm.LogCustomMethodException(error_)
                    MessageBoxHelper.ShowOK(String.Format("{0} exporting the report:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, error_.Message))
                    Return
                End Try

            End With

        End Sub

#End Region

#Region " KeyDown "

        ''' <summary>
        ''' Handles screen shortcut keys. F11 and Alt+C return at once with no action here. F4
        ''' switches highlight between the expand and collapse buttons. Alt+F and Alt+L run the
        ''' filter or clear action only when that button's current permission is Modal. Any failure
        ''' marks the screen for abort.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

            Try
                With _cfg

                    If e.KeyCode = Keys.F11 Then
                        Exit Sub
                    End If

                    ' "=" binds tighter than "And", so this reads e.Alt And (e.KeyCode = Keys.C).
                    ' Both sides are Booleans and both are evaluated.
                    If e.Alt And e.KeyCode = Keys.C Then
                        Exit Sub
                    End If

                    ' Modifiers are not checked, so Alt+F4 or Ctrl+F4 also take this branch and
                    ' stop here.
                    If e.KeyCode = Keys.F4 Then
                        ' A zero width for the expanded filter panel column means the panel is
                        ' collapsed, so the expand button is highlighted. Otherwise the collapse
                        ' button is.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    End If

                    If e.Alt And e.KeyCode = Keys.F Then
                        ' The shortcut follows the same permission as the button. When the button
                        ' is not Modal, for example StaticReadOnly after an invalid filter, Alt+F
                        ' does nothing but still ends key handling here.
                        If _cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Modal Then
                            ' Focus moves to the button before its handler runs, leaving the same
                            ' focus a mouse click would. The handler is reached through
                            ' _cfg.BusinessLogic with Nothing for sender and args, and neither
                            ' handler reads them.
                            _cfg.Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                    If e.Alt And e.KeyCode = Keys.L Then
                        If _cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Modal Then
                            ' Same pattern as Alt+F: the clear button is focused first, then its
                            ' handler runs with Nothing arguments.
                            _cfg.Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                End With

            Catch error_ As Structures.ScreenDataException
                ' ScreenDataException carries its own parameter text and user message, which are
                ' passed on. Other exceptions pass only the exception itself.
                _cfg.SetAbortAndClose(error_, error_.Message, error_.ParameterText, error_.UserErrorMessage)
            Catch error_ As System.Exception
                _cfg.SetAbortAndClose(error_)
            Finally
                ' The Finally runs whether or not an exception was caught. An abort flag already
                ' set on the configuration therefore also ends in ScreenCriticalError here.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region " GridTab Activated /RowDoubleClick/ ButtonClick "

        ''' <summary>
        ''' Runs when the grid tab is activated. The grid control is initialised once, on first use.
        ''' Data is reloaded only when the screen is not yet initialised, the grid is dirty, or
        ''' Grid_DATA reports itself invalid, so returning to the tab with valid data does not
        ''' reload it.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As System.Object, e As System.EventArgs)

            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                ' After a reload, the grid's dependency permission is set to Modal. When no reload
                ' happens, the existing permission is left unchanged.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Modal
            End If

        End Sub

        ''' <summary>
        ''' Dispatches grid button clicks by button name, and an unknown name does nothing. Each
        ''' branch opens a detail screen only when the row has a value in the matching ID column.
        ''' For example, a row with no LegacyProjectID ignores the legacy edit button.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

            With _cfg.Fields

                Select Case buttonName
                    Case "GRID_EDITLEGACYPROJECTBUTTON"
                        If row.Value(.Grid_Columns.LegacyProjectID) IsNot Nothing Then
                            App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.LegacyProject.Details.Configuration),
                                                        New TELRAREL.Main.Screens.LegacyProject.Details.SpawnParameters With {.LegacyProjectID = row.Value(Fields.Grid_Columns.LegacyProjectID)})
                        End If
                    ' Project rows open the project details screen keyed by the row's ProjectID.
                    ' Row double-clicks also come through this branch.
                    Case "GRID_EDITPROJECTBUTTON"
                        If row.Value(.Grid_Columns.ProjectID) IsNot Nothing Then
                            App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.Project.Details.Configuration),
                                                        New TELRAREL.Main.Screens.Project.Details.SpawnParameters With {.ProjectID = row.Value(Fields.Grid_Columns.ProjectID)})
                        End If

                End Select

            End With

        End Sub

        ''' <summary>
        ''' Treats a row double-click as a click on the edit project button, but only when that
        ''' button could be used. That means its permission is Modal, or it is Read while being
        ''' neither a data action nor modal. A Read button flagged as a data action makes the
        ''' double-click do nothing.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As System.Object, row As GridRow)

            With _cfg.Fields

                If (.Grid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Modal) _
                                        OrElse (.Grid_Columns.EditProjectButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Read AndAlso Not .Grid_Columns.EditProjectButton.IsDataAction AndAlso Not .Grid_Columns.EditProjectButton.ControlPermissions.IsModal) Then
                    Grid_ButtonClick(sender, "GRID_EDITPROJECTBUTTON", row)
                End If

            End With

        End Sub

#End Region

#Region " FilterButton /ClearFilterButton "

        ''' <summary>
        ''' Applies the filter. Validation messages are collected first and shown together, joined
        ''' by line breaks, so more checks can be added to errorList. Any message stops the refresh.
        ''' On success, the cached grid data is dropped, the filter is marked as applied, and the
        ''' configuration refreshes.
        ''' </summary>
        Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields
                Dim errorList As New List(Of String)

                ' Rejects a range whose From value is later than its To value. Equal values pass
                ' this check.
                If .CompletedDateFromFilterDatePicker.Value > .CompletedDateToFilterDatePicker.Value Then
                    errorList.Add("'Completed Date From' cannot be after 'Completed Date To'")
                End If

                If errorList.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorList))
                    Exit Sub
                End If

                ' Clearing the cache before Refresh makes GetState report no grid data until new
                ' data is stored.
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()

            End With

        End Sub

        ''' <summary>
        ''' Resets every filter to its default and reloads. Most controls go to Nothing, but the
        ''' workflow status combo is set to -1 and the no-parent-project box is checked. A cleared
        ''' filter therefore still passes True for that box to the report and data layer.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.SpawnParameters = New SpawnParameters
                .TaxContactUIDFilterComboBox.SelectedValue = Nothing
                .AdminUIDFilterComboBox.SelectedValue = Nothing
                ' The client is held in two places: the ID in Fields.ClientID and the visible name
                ' in the selector. Both are cleared together because the export and the editor
                ' dialogs read the ID, not the name.
                .ClientID = Nothing
                .ClientIDFilterSelector.Value = Nothing
                .FilterWorkflowStatusIDFilterComboBox.SelectedValue = -1
                .FilterTaxYearFilterComboBox.SelectedValue = Nothing
                .TaxAuthorityIDFilterComboBox.SelectedValue = Nothing
                .ProjectTypeIDFilterComboBox.SelectedValue = Nothing
                .HasNoParentProjectFilterCheckBox.IsChecked = True
                .OfficeIDFilterComboBox.SelectedValue = Nothing
                .ProjectComplexityIDFilterComboBox.SelectedValue = Nothing
                .AssignedToUIDFilterComboBox.SelectedValue = Nothing
                .TeamMemberUIDFilterComboBox.SelectedValue = Nothing
                .ProjectStatusIDFilterComboBox.SelectedValue = Nothing
                .CompletedDateFromFilterDatePicker.Value = Nothing
                .CompletedDateToFilterDatePicker.Value = Nothing
                ' Unlike FilterButton_Click, the filter is marked as not applied before the
                ' refresh.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With

        End Sub

        ''' <summary>
        ''' Collapses the filter panel, then moves focus forward from the first control of the
        ''' content panel. This requires the content panel to be a TableLayoutPanel holding at least
        ''' one control, otherwise the cast or the index fails.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), Windows.Forms.TableLayoutPanel).Controls(0), True)

        End Sub

        ''' <summary>
        ''' Expands the filter panel and puts focus on the first filter control. IsContentShowing is
        ''' passed through, just as in the collapse handler.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()

        End Sub

#End Region

#Region " FilterControls Changed "

        ''' <summary>
        ''' Opens the client selector with no client preselected. On a non-cancel result, the chosen
        ''' ID and name are copied into Fields, so the export and editor dialogs pick up the new
        ''' client. A cancelled dialog leaves the current client in place.
        ''' </summary>
        Public Sub ClientIDFilterSelector_Button_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields

                Dim dialogResult As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Client.Selector.Configuration), _
                                                           New Client.Selector.SpawnParameters With {.ClientID = Nothing})
                If dialogResult.Result <> Windows.Forms.DialogResult.Cancel Then
                    _cfg.Fields.ClientID = DirectCast(dialogResult.Fields, Client.Selector.Fields).ClientID
                    _cfg.Fields.ClientIDFilterSelector.Value = DirectCast(dialogResult.Fields, Client.Selector.Fields).ClientName
                End If

            End With

        End Sub

        ''' <summary>
        ''' Shared filter-change sequence. The Filter button is Modal only while DataBinder reports
        ''' valid filters, and StaticReadOnly otherwise. The cached grid data is dropped. Once the
        ''' screen is initialised, the applied flag is cleared and the results panel hidden, so no
        ''' rows are shown for filter values that were not applied. RefreshState then finds no cache
        ''' and makes the export button read-only.
        ''' </summary>
        Public Sub TaxContactUIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Modal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.StaticReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    ' Before the screen is initialised, only the cache and button permissions
                    ' change. The applied flag and the content panel visibility are left alone.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch error_ As Structures.ScreenDataException
                _cfg.SetAbortAndClose(error_, error_.Message, error_.ParameterText, error_.UserErrorMessage)
            Catch error_ As System.Exception
                _cfg.SetAbortAndClose(error_)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Same sequence for the admin filter. The order matters: RefreshState reads
        ''' Grid_DATA.CacheItem, which must already be cleared for the export button to become
        ''' read-only.
        ''' </summary>
        Public Sub AdminUIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Modal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.StaticReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch error_ As Structures.ScreenDataException
                _cfg.SetAbortAndClose(error_, error_.Message, error_.ParameterText, error_.UserErrorMessage)
            Catch error_ As System.Exception
                _cfg.SetAbortAndClose(error_)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Triggered by a change of the selector's text rather than a value selection, but runs the
        ''' same sequence. Fields.ClientID itself is set only by the selector dialog and by Clear,
        ''' not here.
        ''' </summary>
        Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Modal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.StaticReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch error_ As Structures.ScreenDataException
                _cfg.SetAbortAndClose(error_, error_.Message, error_.ParameterText, error_.UserErrorMessage)
            Catch error_ As System.Exception
                _cfg.SetAbortAndClose(error_)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Same sequence for workflow status. Clear sets this combo to -1 rather than Nothing, and
        ''' this handler treats that value like any other.
        ''' </summary>
        Public Sub FilterWorkflowStatusIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Modal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.StaticReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch error_ As Structures.ScreenDataException
                _cfg.SetAbortAndClose(error_, error_.Message, error_.ParameterText, error_.UserErrorMessage)
            Catch error_ As System.Exception
                _cfg.SetAbortAndClose(error_)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Same sequence for tax year. Any failure inside, including one from Filters_IsValid,
        ''' marks the screen for abort and ends in a critical screen error in Finally.
        ''' </summary>
        Public Sub FilterTaxYearFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Modal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.StaticReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch error_ As Structures.ScreenDataException
                _cfg.SetAbortAndClose(error_, error_.Message, error_.ParameterText, error_.UserErrorMessage)
            Catch error_ As System.Exception
                _cfg.SetAbortAndClose(error_)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Tax authority acts as the parent of the project type filter. Besides the shared
        ''' sequence, it resets the project type selection. It then either reloads that combo's list
        ''' for the chosen authority, or empties the combo and makes it Read when no authority is
        ''' chosen.
        ''' </summary>
        Public Sub TaxAuthorityIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Modal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.StaticReadOnly
                    End If
                    'Child
                    .ProjectTypeIDFilterComboBox.SelectedValue = Nothing
                    ' The old project type is cleared before the reload, so a type chosen under
                    ' the previous authority does not stay selected.
                    If Not .TaxAuthorityIDFilterComboBox.SelectedValue Is Nothing Then
                        ' The selected authority is passed as the third argument to
                        ' ProjectType_SimpleList.Get. A result without Success is turned into a
                        ' ScreenDataException built from the cache item, which the Catch below
                        ' turns into an abort.
                        FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM = Helpers.RENNONOR.DataLayer.ProjectType_SimpleList.Get(False, CType(Nothing, Integer?), .TaxAuthorityIDFilterComboBox.SelectedValue, False)
                        If Not FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM.Success Then
                            Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM)
                        End If
                        ' WFSV.IsSuppressEvents is raised only for the Initialize call and lowered
                        ' right after it, so only the list rebuild runs under that flag.
                        WFSV.IsSuppressEvents = True
                        .ProjectTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM.Data,
                            DAL.Silos.ProjectType_SimpleList.Fields.PROJECTTYPEID, DAL.Silos.ProjectType_SimpleList.Fields.PROJECTTYPECODE)
                        WFSV.IsSuppressEvents = False
                        ' The child's dependency permission follows the parent: Modal while an
                        ' authority is selected, Read when none is.
                        .ProjectTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Modal
                    Else
                        .ProjectTypeIDFilterComboBox.Clear()
                        .ProjectTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Read
                    End If
                    ' The shared steps run after the child combo is rebuilt, so RefreshState sees
                    ' the final state of both filters.
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch error_ As Structures.ScreenDataException
                _cfg.SetAbortAndClose(error_, error_.Message, error_.ParameterText, error_.UserErrorMessage)
            Catch error_ As System.Exception
                _cfg.SetAbortAndClose(error_)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Project type runs only the shared sequence. Its list of choices is maintained by the tax
        ''' authority handler.
        ''' </summary>
        Public Sub ProjectTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Modal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.StaticReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch error_ As Structures.ScreenDataException
                _cfg.SetAbortAndClose(error_, error_.Message, error_.ParameterText, error_.UserErrorMessage)
            Catch error_ As System.Exception
                _cfg.SetAbortAndClose(error_)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Toggling the no-parent-project box runs the same sequence. Clear leaves this box
        ''' checked.
        ''' </summary>
        Public Sub HasNoParentProjectFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Modal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.StaticReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch error_ As Structures.ScreenDataException
                _cfg.SetAbortAndClose(error_, error_.Message, error_.ParameterText, error_.UserErrorMessage)
            Catch error_ As System.Exception
                _cfg.SetAbortAndClose(error_)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Office filter: shared sequence with no dependent controls.
        ''' </summary>
        Public Sub OfficeIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Modal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.StaticReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch error_ As Structures.ScreenDataException
                _cfg.SetAbortAndClose(error_, error_.Message, error_.ParameterText, error_.UserErrorMessage)
            Catch error_ As System.Exception
                _cfg.SetAbortAndClose(error_)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Project complexity filter: shared sequence with no dependent controls.
        ''' </summary>
        Public Sub ProjectComplexityIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Modal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.StaticReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch error_ As Structures.ScreenDataException
                _cfg.SetAbortAndClose(error_, error_.Message, error_.ParameterText, error_.UserErrorMessage)
            Catch error_ As System.Exception
                _cfg.SetAbortAndClose(error_)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Assigned-to filter: shared sequence. The value is read again only when Filter, export or
        ''' Refresh runs.
        ''' </summary>
        Public Sub AssignedToUIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Modal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.StaticReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch error_ As Structures.ScreenDataException
                _cfg.SetAbortAndClose(error_, error_.Message, error_.ParameterText, error_.UserErrorMessage)
            Catch error_ As System.Exception
                _cfg.SetAbortAndClose(error_)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Team member filter: shared sequence. Like the other filters, it only invalidates results
        ''' and never loads data itself.
        ''' </summary>
        Public Sub TeamMemberUIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Modal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.StaticReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch error_ As Structures.ScreenDataException
                _cfg.SetAbortAndClose(error_, error_.Message, error_.ParameterText, error_.UserErrorMessage)
            Catch error_ As System.Exception
                _cfg.SetAbortAndClose(error_)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Project status filter: shared sequence. Clear resets it to Nothing.
        ''' </summary>
        Public Sub ProjectStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Modal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.StaticReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch error_ As Structures.ScreenDataException
                _cfg.SetAbortAndClose(error_, error_.Message, error_.ParameterText, error_.UserErrorMessage)
            Catch error_ As System.Exception
                _cfg.SetAbortAndClose(error_)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Completed-from date: shared sequence only. The From-after-To check lives in
        ''' FilterButton_Click and the bounds check in the Leave handler, so a reversed range is
        ''' accepted here until Filter is pressed.
        ''' </summary>
        Public Sub CompletedDateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Modal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.StaticReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch error_ As Structures.ScreenDataException
                _cfg.SetAbortAndClose(error_, error_.Message, error_.ParameterText, error_.UserErrorMessage)
            Catch error_ As System.Exception
                _cfg.SetAbortAndClose(error_)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Completed-to date: same as the From picker, with no range check at this point.
        ''' </summary>
        Public Sub CompletedDateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Modal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.StaticReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()

                End With

            Catch error_ As Structures.ScreenDataException
                _cfg.SetAbortAndClose(error_, error_.Message, error_.ParameterText, error_.UserErrorMessage)
            Catch error_ As System.Exception
                _cfg.SetAbortAndClose(error_)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region " Filter Date Validation "

        ''' <summary>
        ''' On leaving the From picker, a value below the picker's MinValue or above its MaxValue is
        ''' reported and cleared. The message shows the bound in dd/MM/yyyy format, and an empty
        ''' picker is left as it is.
        ''' </summary>
        Public Sub CompletedDateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields

                If .CompletedDateFromFilterDatePicker.Value IsNot Nothing Then
                    If .CompletedDateFromFilterDatePicker.Value < .CompletedDateFromFilterDatePicker.MinValue Then
                        MessageBoxHelper.ShowOK(String.Format("'Completed Date From' cannot be before {0:dd/MM/yyyy}", .CompletedDateFromFilterDatePicker.MinValue))
                        .CompletedDateFromFilterDatePicker.Value = Nothing
                    End If
                End If
                ' Checked again because the block above may already have cleared the value. In
                ' that case the MaxValue comparison is skipped.
                If .CompletedDateFromFilterDatePicker.Value IsNot Nothing Then
                    If .CompletedDateFromFilterDatePicker.Value > .CompletedDateFromFilterDatePicker.MaxValue Then
                        MessageBoxHelper.ShowOK(String.Format("'Completed Date From' cannot be after {0:dd/MM/yyyy}", .CompletedDateFromFilterDatePicker.MaxValue))
                        .CompletedDateFromFilterDatePicker.Value = Nothing
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Same bounds check for the To picker, using its own MinValue and MaxValue and its own
        ''' message wording.
        ''' </summary>
        Public Sub CompletedDateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields

                If .CompletedDateToFilterDatePicker.Value IsNot Nothing Then
                    If .CompletedDateToFilterDatePicker.Value < .CompletedDateToFilterDatePicker.MinValue Then
                        MessageBoxHelper.ShowOK(String.Format("'Completed Date To' cannot be before {0:dd/MM/yyyy}", .CompletedDateToFilterDatePicker.MinValue))
                        .CompletedDateToFilterDatePicker.Value = Nothing
                    End If
                End If
                ' Re-tested after the first block for the same reason as in the From handler: a
                ' cleared value skips the upper-bound check.
                If .CompletedDateToFilterDatePicker.Value IsNot Nothing Then
                    If .CompletedDateToFilterDatePicker.Value > .CompletedDateToFilterDatePicker.MaxValue Then
                        MessageBoxHelper.ShowOK(String.Format("'Completed Date To' cannot be after {0:dd/MM/yyyy}", .CompletedDateToFilterDatePicker.MaxValue))
                        .CompletedDateToFilterDatePicker.Value = Nothing
                    End If
                End If

            End With
        End Sub
#End Region

#Region " State "

        ''' <summary>
        ''' Builds a State flagged as having no grid data when there is no cache item, or when
        ''' GeneralHelpers.IsEmpty reports its Data as empty. Clearing the cache in any filter
        ''' handler therefore yields a no-data state.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                Return New State(Grid_DATA.CacheItem Is Nothing OrElse Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))

            End With

        End Function

        ''' <summary>
        ''' Recomputes State and reapplies permissions. Both controls are reset first, so a
        ''' StaticReadOnly left from an earlier empty state does not linger once data arrives. The
        ''' export button is StaticReadOnly only while HasNoGridData is set, and ApplyPermissionType
        ''' makes the result take effect. The grid tab is reset and reapplied without a state rule
        ''' of its own.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    _currentState = GetState()
                    .GridTab.ControlPermissions.ResetState()
                    .ExportReportButton.ControlPermissions.ResetState()

                    If _currentState.HasNoGridData Then
                        .ExportReportButton.ControlPermissions.StatePermissionType = Security.PermissionType.StaticReadOnly
                    End If

                    .ExportReportButton.ControlPermissions.ApplyPermissionType()

                    .GridTab.ControlPermissions.ApplyPermissionType()

                End With

            Catch error_ As Structures.ScreenDataException
                _cfg.SetAbortAndClose(error_, error_.Message, error_.ParameterText, error_.UserErrorMessage)
            Catch error_ As System.Exception
                _cfg.SetAbortAndClose(error_)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Last State stored by RefreshState. Before the first call it holds the field's default
        ''' value.
        ''' </summary>
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

    End Class

End Namespace
