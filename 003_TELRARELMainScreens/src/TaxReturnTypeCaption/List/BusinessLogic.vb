' Runs the list screen for tax return type captions: filter controls, a results grid, an Excel
' export and shortcut keys, all reached through the shared Configuration held in _cfg. Changing
' any filter re-checks the filters, drops the cached grid data, hides the content panel once the
' screen is initialised, and calls RefreshState, which suspends the export button while there is
' no grid data. The filter button clears the cache, raises IsFilterButtonClicked and refreshes the
' configuration, while the grid tab rebinds the grid only when the data is missing, dirty or
' invalid. Grid buttons and row double-clicks open editor dialogs and refresh the list when they
' report a change.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturnTypeCaption.List

    ''' <summary>
    ''' Owns no controls itself; every handler reads and writes the screen through _cfg, and the
    ''' only state it keeps apart from that is the CurrentState snapshot.
    ''' </summary>
    Public Class BusinessLogic

#Region "Objects"

        ''' <summary>
        ''' Set once in the constructor and never replaced, so every handler works on the same
        ''' screen configuration, its Fields, DataBinder and flags.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties"

        ''' <summary>
        ''' Holds the last State built by RefreshState through the _CurrentState backing field; it
        ''' stays Nothing until RefreshState has run once.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Only stores the configuration; no control is touched until a handler runs.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region "ControlEvents"

        ''' <summary>
        ''' The report is built from the current filter control values, not from the grid rows, so
        ''' the filters are passed in the same order as the report constructor takes them.
        ''' </summary>
        Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                Try

                    ' IsChecked is read through .Value, so both check boxes must hold True or
                    ' False; ClearFilterButton_Click resets them to False rather than Nothing for
                    ' that reason, and a missing value would land in the general Catch below.
                    Dim reportHelper As New RalnoRo.Reporting.Helpers.ReportHelper(New TELRAREL.Common.Reports.TaxReturnTypeCaption.Excel.Report(
                        .TaxReturnTypeIDFilterComboBox.SelectedValue,
                        .QuestionIDFilterComboBox.SelectedValue,
                        .ScreenIDFilterComboBox.SelectedValue,
                        .IsNotMasterCaptionFilterCheckBox.IsChecked.Value,
                        .IsNotExtraLabelFilterCheckBox.IsChecked.Value,
                        CStr(.DBSearchTextFilterTextBox.Value),
                        .CopyQuestionInfoStatusIDFilterComboBox.SelectedValue,
                        .CCHExportQuestionInfoStatusIDFilterComboBox.SelectedValue,
                        .CCHImportQuestionInfoStatusIDFilterComboBox.SelectedValue))

                    ' A failed open is reported through the helper's ErrorMessage rather than an
                    ' exception, so it is shown here and the screen carries on.
                    If Not reportHelper.OpenAsExcel Then

                        MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)

                    End If

                Catch ex As CacheItemException

                    ' A cache failure is logged and its user-facing message shown; unlike the
                    ' other handlers, export errors never set the abort flag, so the screen stays
                    ' open.
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)

                Catch ex As Exception

                    ' Any other failure is logged and shown with the exception text appended after
                    ' two blank lines.
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK("An error occurred while exporting the report:" & vbCrLf & vbCrLf & ex.Message)

                End Try

            End With

        End Sub

        ''' <summary>
        ''' Shortcut keys for the list screen; each matched key returns at once, and unmatched keys
        ''' fall through with nothing done.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            Try

                With _cfg

                    ' F11 and Alt+C are matched so that they stop here without any action and
                    ' never reach the later branches.
                    If e.KeyCode = Keys.F11 Then

                        Return

                    ElseIf e.Alt And e.KeyCode = Keys.C Then

                        Return

                    ElseIf e.KeyCode = Keys.F4 Then

                        ' A filter panel column width of 0 means the panel is collapsed, so F4
                        ' highlights the expand button; any other width highlights the collapse
                        ' button.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If

                        Return

                    ElseIf e.Alt And e.KeyCode = Keys.F Then

                        ' The permission check keeps Alt+F from running a filter the button itself
                        ' would refuse; the button is selected first, then the handler on
                        ' _cfg.BusinessLogic runs with Nothing arguments, which FilterButton_Click
                        ' does not read.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If

                        Return

                    ElseIf e.Alt And e.KeyCode = Keys.L Then

                        ' Alt+L follows the same rule for the clear button, so a disabled clear
                        ' button cannot be bypassed from the keyboard.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If

                        Return

                    End If

                End With

            Catch ex As ScreenDataException

                ' Screen data errors pass their parameter text and user message on to the abort
                ' call; any other exception passes only itself.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                ' Checked even when no exception was caught, so an abort flag already set on the
                ' configuration also triggers the critical error handling here.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region "TabControl"

        ''' <summary>
        ''' Runs when the grid tab needs refreshing: the grid is initialised lazily on first use,
        ''' then rebound only when needed.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

            ' Initialisation happens at most once per grid, because later calls see IsInitialised
            ' already True.
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            ' A rebind happens when the screen has not finished initialising, the grid is marked
            ' dirty, or the cached grid data is no longer valid, as after a filter change clears
            ' it; otherwise the existing rows are kept.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then

                _cfg.DataBinder.Refresh_Grid()
                ' The grid's dependency permission is enabled only after a rebind, so the grid
                ' becomes usable only once data has been bound.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

            End If

        End Sub

#End Region

#Region "Grids"

        ''' <summary>
        ''' Dispatches grid button clicks by name; names other than the two handled here do nothing.
        ''' Empty cells reach the editors as Nothing through DirectCast to Integer? and CStr.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

            With _cfg.Fields

                Select Case buttonName

                    Case "GRID_EDITHELPTEXTBUTTON"

                        ' Rows without a tax return type ID are ignored, so the help text editor
                        ' opens only for rows that carry one.
                        If Not row.Value(Fields.Grid_Columns.TaxReturnTypeID) Is Nothing Then

                            ' The help text editor gets only the caption, column and help text
                            ' identifiers, with IsActive always True.
                            Dim result = App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.HelpText.Editor.Configuration), New TELRAREL.Main.Screens.HelpText.Editor.SpawnParameters With {
                                .CaptionID = DirectCast(row.Value(Fields.Grid_Columns.CaptionID), Integer?),
                                .ColumnName = CStr(row.Value(Fields.Grid_Columns.ColumnName)),
                                .HelpTextID = DirectCast(row.Value(Fields.Grid_Columns.HelpTextID), Integer?),
                                .IsActive = True
                            })

                            ' The list is reloaded when the dialog was not cancelled, and also
                            ' after Cancel when the result reports a row-version validation; a
                            ' plain Cancel leaves the grid as it is.
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                                _cfg.Refresh()
                            End If

                        End If
                    ' The caption editor receives every editable and display value of the row, so
                    ' a new grid column the editor needs must be added to both the grid columns
                    ' and this list.
                    Case "GRID_EDITTAXRETURNTYPECAPTIONBUTTON"

                        If Not row.Value(Fields.Grid_Columns.TaxReturnTypeID) Is Nothing Then

                            Dim result = App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxReturnTypeCaption.Editor.Configuration), New TELRAREL.Main.Screens.TaxReturnTypeCaption.Editor.SpawnParameters With {
                                .Caption = CStr(row.Value(Fields.Grid_Columns.Caption)),
                                .CaptionID = DirectCast(row.Value(Fields.Grid_Columns.CaptionID), Integer?),
                                .CCHExportQuestionInfoStatusID = DirectCast(row.Value(Fields.Grid_Columns.CCHExportQuestionInfoStatusID), Integer?),
                                .CCHImportQuestionInfoStatusID = DirectCast(row.Value(Fields.Grid_Columns.CCHImportQuestionInfoStatusID), Integer?),
                                .ColumnName = CStr(row.Value(Fields.Grid_Columns.ColumnName)),
                                .CopyQuestionInfoStatusID = DirectCast(row.Value(Fields.Grid_Columns.CopyQuestionInfoStatusID), Integer?),
                                .InternalNotes = CStr(row.Value(Fields.Grid_Columns.InternalNotes)),
                                .MasterCaption = CStr(row.Value(Fields.Grid_Columns.MasterCaption)),
                                .ScreenFullCaption = CStr(row.Value(Fields.Grid_Columns.ScreenFullCaption)),
                                .TaxReturnTypeCaptionID = DirectCast(row.Value(Fields.Grid_Columns.TaxReturnTypeCaptionID), Integer?),
                                .TaxReturnTypeFullName = CStr(row.Value(Fields.Grid_Columns.TaxReturnTypeFullName)),
                                .TaxReturnTypeID = DirectCast(row.Value(Fields.Grid_Columns.TaxReturnTypeID), Integer?)
                            })

                            ' Same reload rule as the help text editor: a plain Cancel is the only
                            ' case that skips _cfg.Refresh.
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                                _cfg.Refresh()
                            End If

                        End If

                End Select

            End With

        End Sub

        ''' <summary>
        ''' A double-click opens the caption editor only when its grid button would allow it. With
        ''' the permission Enabled it opens; with Modal it opens only if the button is not a data
        ''' action and its permissions are not modal; Suspended or any other type does nothing.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

            With _cfg.Fields

                If .Grid_Columns.EditTaxReturnTypeCaptionButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse (.Grid_Columns.EditTaxReturnTypeCaptionButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Modal AndAlso Not .Grid_Columns.EditTaxReturnTypeCaptionButton.IsDataAction AndAlso Not .Grid_Columns.EditTaxReturnTypeCaptionButton.ControlPermissions.IsModal) Then
                    ' Routes through Grid_ButtonClick with the button's own name, so the same tax
                    ' return type ID guard and refresh rule apply.
                    Grid_ButtonClick(sender, "GRID_EDITTAXRETURNTYPECAPTIONBUTTON", row)
                End If

            End With

        End Sub

#End Region


#Region "ButtonEvents"

        ''' <summary>
        ''' Applies the current filters: the cache is cleared so the data must be fetched again, and
        ''' the flag is raised before Refresh so the refresh runs with it set.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                Grid_DATA.CacheItem = Nothing

                _cfg.IsFilterButtonClicked = True

                _cfg.Refresh()

            End With

        End Sub

        ''' <summary>
        ''' Restores every filter to its empty state and reloads; SpawnParameters is replaced with a
        ''' new instance so values passed in when the screen was opened no longer apply.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                Grid_DATA.CacheItem = Nothing

                _cfg.SpawnParameters = New SpawnParameters

                ' Combo boxes and the search text go to Nothing, while the two check boxes go to
                ' False so that the export's IsChecked.Value reads stay valid.
                .TaxReturnTypeIDFilterComboBox.SelectedValue = Nothing
                .QuestionIDFilterComboBox.SelectedValue = Nothing
                .ScreenIDFilterComboBox.SelectedValue = Nothing
                .IsNotMasterCaptionFilterCheckBox.IsChecked = False
                .IsNotExtraLabelFilterCheckBox.IsChecked = False
                .DBSearchTextFilterTextBox.Value = Nothing
                .CopyQuestionInfoStatusIDFilterComboBox.SelectedValue = Nothing
                .CCHExportQuestionInfoStatusIDFilterComboBox.SelectedValue = Nothing
                .CCHImportQuestionInfoStatusIDFilterComboBox.SelectedValue = Nothing

                ' Lowered only after all controls are reset, so the following Refresh runs as an
                ' unfiltered load rather than a filter request.
                _cfg.IsFilterButtonClicked = False

                _cfg.Refresh()

            End With

        End Sub


        ''' <summary>
        ''' After collapsing, focus moves on from the first control in the content panel, so that
        ''' panel must be a TableLayoutPanel holding at least one control.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

        End Sub

        ''' <summary>
        ''' After expanding, focus goes to the first filter so the user can type straight away.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

            _cfg.SelectFirstFilter()

        End Sub

#End Region

#Region "FilterEvents"

        ''' <summary>
        ''' Shared steps for every filter change: re-check the filters, invalidate the cached data,
        ''' hide results once initialised, then recompute the button state.
        ''' </summary>
        Public Sub TaxReturnTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' Only the modal permission layer is set here: Enabled when the data binder
                    ' accepts the filters, otherwise Suspended, which blocks the filter button and
                    ' its Alt+F shortcut.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Suspended
                    End If

                    ' Cached results no longer match the filters, so they are dropped;
                    ' RefreshState then sees no data and suspends export until the filter is
                    ' applied again.
                    Grid_DATA.CacheItem = Nothing

                    ' Before the screen is initialised, the flag and the content panel are left
                    ' untouched; afterwards the results are hidden until the filter button is
                    ' pressed again.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Must run after the cache is cleared so that the state it builds reflects the
                    ' missing data.
                    RefreshState()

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
        ''' Question filter change; same steps as the tax return type filter, so a change to one
        ''' handler must be copied to the others.
        ''' </summary>
        Public Sub QuestionIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Suspended
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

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
        ''' Screen filter change; hides the results and suspends export exactly like the other
        ''' filters.
        ''' </summary>
        Public Sub ScreenIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Suspended
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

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
        ''' Toggling this check box is treated like any other filter change: results are hidden
        ''' until the filter is applied again.
        ''' </summary>
        Public Sub IsNotMasterCaptionFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Suspended
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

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
        ''' Same handling for the extra label check box; the toggle alone never reloads data.
        ''' </summary>
        Public Sub IsNotExtraLabelFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Suspended
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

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
        ''' Runs on every text change, so each keystroke in the search box re-validates the filters
        ''' and clears the cache.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Suspended
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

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
        ''' Copy status filter change; the cache is cleared even when the new value equals the old
        ''' one.
        ''' </summary>
        Public Sub CopyQuestionInfoStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Suspended
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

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
        ''' Export status filter change; follows the shared filter-change steps.
        ''' </summary>
        Public Sub CCHExportQuestionInfoStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Suspended
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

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
        ''' Import status filter change, the last of the eight filter handlers with identical
        ''' bodies.
        ''' </summary>
        Public Sub CCHImportQuestionInfoStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Suspended
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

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

#Region "State"

        ''' <summary>
        ''' HasNoGridData is True when there is no cache item or its data is empty; OrElse stops
        ''' before reading Data when the cache item is Nothing. For example, right after a filter
        ''' change the cache is Nothing, giving True.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                Return New State(Grid_DATA.CacheItem Is Nothing OrElse TELRAREL.Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))

            End With

        End Function

        ''' <summary>
        ''' Recomputes the state and reapplies permissions; each control is reset before its state
        ''' layer is set, so a Suspended from an earlier call does not outlive the condition that
        ''' caused it.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    ' Written through the backing field because CurrentState is read-only to
                    ' callers.
                    _CurrentState = GetState()

                    .GridTab.ControlPermissions.ResetState()

                    .ExportReportButton.ControlPermissions.ResetState()

                    ' With no grid data, such as after any filter change, the export button is
                    ' suspended; with data present it keeps whatever the other permission layers
                    ' allow.
                    If _CurrentState.HasNoGridData Then
                        .ExportReportButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Suspended
                    End If
                    .ExportReportButton.ControlPermissions.ApplyPermissionType()

                    ' The grid tab is reset and reapplied with no state rule of its own, so only
                    ' its other permission layers decide it.
                    .GridTab.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex As ScreenDataException

                ' Errors here follow the same abort-and-close path as the event handlers that call
                ' this method.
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
