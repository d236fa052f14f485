' Handles the user actions of a filtered list screen of pending proforma tax returns: filter
' changes, filter and clear buttons, shortcut keys, grid buttons and clicks, saving, cancelling
' and Excel export. Every handler works through the shared Configuration, reaching its Fields for
' controls, its DataBinder for loading, checking and saving data, and its Refresh for reloading
' the whole screen. Filter changes drop the cached grid data and hide the content panel, so the
' grid is only reloaded when the filter button forces a refresh. Grid edits set the dirty flag,
' which pushes the screen into a modal state that locks the main form and filters until the user
' saves or cancels. Unexpected errors in most event handlers are routed to SetAbortAndClose, and a
' final check then reports a critical screen error.
Imports RalnoRo.Reporting
Imports RalnoRo.WinForms
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Main.Screens.TaxReturn_PendingProforma.List
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports System.Data.DataTableExtensions
Imports RalnoRo.WinForms.Controls.Base
Imports System.Windows.Forms.Control

Namespace TaxReturn_PendingProforma.List

    ''' <summary>
    ''' Holds no data of its own apart from the configuration and the last modal and state
    ''' snapshots, so every decision is read fresh from the controls, the grid and the DataBinder.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Gives access to the screen's controls, data binder and refresh logic; all handlers
        ''' depend on it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The configuration must already expose its Fields and DataBinder before any handler runs,
        ''' since none of them checks for Nothing.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds the Excel report from the five current filter values as they appear on screen,
        ''' not from the filters used for the last grid load.
        ''' </summary>
        Public Sub ExportReportButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                Try
                    Dim report = New RalnoRo.Reporting.Helpers.ReportHelper(New TELRAREL.Common.Reports.TaxReturn_PendingProforma.Excel.Report(.TaxYearFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .ClientStatusIDFilterComboBox.SelectedValue, .TaxContactUIDFilterComboBox.SelectedValue, .DBSearchTextFilterTextBox.Value))

                    ' A False result from OpenAsExcel means the report could not be produced, and
                    ' the helper's own error text is shown to the user.
                    If report.OpenAsExcel Then
                    Else
                        MessageBoxHelper.ShowOK(report.ErrorMessage)
                    End If

                Catch ex As CacheItemException
                    ' Cache failures carry a message meant for the user, so it is shown in place
                    ' of the raw exception text.
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)

                Catch ex As Exception
                    ' Any other failure is logged and then shown with its exception message under
                    ' a generic heading.
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbCrLf}{vbCrLf}{ex.Message}")
                End Try

            End With

        End Sub

        ''' <summary>
        ''' Maps shortcut keys to screen actions. Plain F keys only move focus or highlight a
        ''' control, while the Alt combinations also run the action, and only when the control is
        ''' currently Editable.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)

            Try

                With _cfg

                    ' Select Case True runs only the first case whose expression is True, so the
                    ' order of the cases decides which shortcut wins.
                    Select Case True

                        ' F12 only focuses the save button, and only while the Grid tab is
                        ' showing; it does not save.
                        Case e.KeyCode = Keys.F12
                            If .Fields.Tabs.SelectedTab = "Grid" Then
                                _cfg.Fields.GridSaveButton.Select()
                            End If

                        ' Comparison binds tighter than And here, so this reads as Alt held
                        ' together with the S key. The save runs only when the save button is
                        ' Editable, which depends on the modal and validity state set in
                        ' Grid_RefreshControlPermissions.
                        Case e.Alt And e.KeyCode = Keys.S
                            If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable AndAlso _
                                .Fields.Tabs.SelectedTab = "Grid" Then
                                .Fields.GridSaveButton.Select()
                                ' The button is selected first so that focus leaves the grid
                                ' before the save runs.
                                .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                            End If

                        Case e.KeyCode = Keys.F11
                            If .Fields.Tabs.SelectedTab = "Grid" Then
                                _cfg.Fields.GridCancelButton.Select()
                            End If

                        ' Alt+C discards pending grid edits through the same path as the cancel
                        ' button.
                        Case e.Alt And e.KeyCode = Keys.C
                            If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable AndAlso _
                                .Fields.Tabs.SelectedTab = "Grid" Then
                                .Fields.GridCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If

                        Case e.KeyCode = Keys.F4
                            ' A zero width on the expanded filter panel column means the panel is
                            ' collapsed, so F4 highlights whichever button would toggle it from
                            ' its current state.
                            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                                _cfg.Fields.FilterPanelExpandButton.Highlight()
                            Else
                                _cfg.Fields.FilterPanelCollapseButton.Highlight()
                            End If

                        Case e.Alt And e.KeyCode = Keys.F
                            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                                .Fields.FilterPanelFilterButton.Select()
                                .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                            End If

                        Case e.Alt And e.KeyCode = Keys.L
                            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                                .Fields.FilterPanelClearButton.Select()
                                .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                            End If

                    End Select

                End With

            Catch ex As ScreenDataException
                ' Data errors carry extra parameter and user text that is passed on; any other
                ' exception is recorded with defaults. In both cases the Finally block reports a
                ' critical screen error once the abort flag is set.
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
        ''' Loads the grid when its tab is shown. The grid control is initialised once on first use,
        ''' and its data is only reloaded when needed, so switching tabs does not discard what is
        ''' already loaded.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)

            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            ' The grid is reloaded when the screen has not finished initialising, when the grid
            ' holds unsaved edits, or when the cached grid data is no longer valid.
            If (Not _cfg.IsInitialised) OrElse (_cfg.Fields.Grid.IsDirty) OrElse (Not Grid_DATA.IsValid) Then

                _cfg.DataBinder.Refresh_Grid()

                ' After a reload the grid's dependency permission is made Editable, so the grid
                ' becomes usable even if it started in another state.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Editable

            End If

        End Sub

        ''' <summary>
        ''' Called after any row edit. It stores the row's validity in the hidden COLUMN_ISVALID
        ''' column, which Grid_IsValid later scans, and then recomputes the modal and button
        ''' permissions.
        ''' </summary>
        Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
            If row IsNot Nothing Then
                row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
            End If
            Grid_RefreshControlPermissions(UserInteractionType.DependencyRelated, _cfg.Fields.Grid.Name)
        End Sub

        ''' <summary>
        ''' Dispatches grid button clicks by the button's name string, so the names here must match
        ''' the names given to the grid's button columns.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

            With _cfg.Fields

                Select Case buttonName
                    Case "GRID_EDITCLIENTBUTTON"

                        ' Only rows that already have a tax return ID open the client details
                        ' screen, which receives the row's ClientID through its spawn parameters.
                        If row.Value(Fields.Grid_Columns.TaxReturnID) IsNot Nothing Then

                            Dim sp As New Screens.Client.Details.SpawnParameters
                            sp.ClientID = DirectCast(row.Value(Fields.Grid_Columns.ClientID), Integer?)
                            App.MainForm.OpenScreen(GetType(Screens.Client.Details.Configuration), sp, False)

                        End If

                    Case "GRID_DELETEBUTTON"
                        ' An existing row that is not newly added but has no TaxReturnID cannot be
                        ' marked for deletion, so the user is told and the handler stops.
                        If .Grid.CurrentRow.IsAdded = False Then

                            If .Grid.CurrentRow.Value(Fields.Grid_Columns.TaxReturnID) Is Nothing Then
                                MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                                Exit Sub
                            End If

                        End If

                        ' Rows without a database key, either Nothing or DBNull, are removed from
                        ' the grid at once. Rows that exist in the database are only flagged, and
                        ' flipping the flag means a second click restores the row before saving.
                        If .Grid.CurrentRow.Value(Fields.Grid_Columns.TaxReturnID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.TaxReturnID) Is System.DBNull.Value Then
                            .Grid.DeleteCurrentRow()
                        Else
                            .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                        End If

                        .Grid.RepaintCurrentRow()
                        ' Marking the grid dirty is what makes Grid_RefreshControlPermissions
                        ' switch the screen into its modal state, showing the save and cancel
                        ' buttons.
                        .Grid.IsDirty = True

                        ' Revalidates the affected row and refreshes permissions straight away, so
                        ' the save button reflects the change.
                        Grid_GridChanged(.Grid, .Grid.CurrentRow)

                End Select

            End With

        End Sub

        Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

            With _cfg.Fields

                ' Only clicks on the error button column of a row whose error flag is set show
                ' anything; clicks on other cells are ignored here.
                If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
                    ' An empty error text still gets a fallback message, so the user always sees a
                    ' response to the click.
                    If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT))
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If
                End If

            End With

        End Sub

        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
            With _cfg.Fields
                ' AndAlso binds tighter than OrElse, so this reads as Editable, or ReadOnly when
                ' the button is neither a data action nor modal. In either case the double-click
                ' behaves as a click on the edit client button.
                If Fields.Grid_Columns.EditClientButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable OrElse _
                    Fields.Grid_Columns.EditClientButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.EditClientButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditClientButton.ControlPermissions.IsModal Then
                    Grid_ButtonClick(sender, "GRID_EDITCLIENTBUTTON", row)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Forces a reload with the current filters. Clearing the cache matters because a refresh
        ''' with unchanged filters would otherwise reuse the cached grid data.
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                'refresh cache. otherwise Grid load is not called (if the same filters selected)
                Grid_DATA.CacheItem = Nothing

                ' Setting this flag before Refresh tells the refresh that the user asked for
                ' results, in contrast to the filter-change handlers, which reset it.
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()

            End With

        End Sub

        ''' <summary>
        ''' Resets every filter and spawn parameter, then refreshes the screen with the flag
        ''' cleared, so the grid is not treated as a requested search.
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                'refresh cache. otherwise Grid load is not called (if the same filters selected)
                Grid_DATA.CacheItem = Nothing

                ' New spawn parameters replace any values the screen was opened with, so they
                ' cannot reapply the old filters on refresh.
                _cfg.SpawnParameters = New SpawnParameters

                .TaxYearFilterComboBox.SelectedValue = Nothing
                .OfficeIDFilterComboBox.SelectedValue = Nothing
                .ClientStatusIDFilterComboBox.SelectedValue = Nothing
                .TaxContactUIDFilterComboBox.SelectedValue = Nothing
                .DBSearchTextFilterTextBox.Value = Nothing

                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()

            End With

        End Sub


        ''' <summary>
        ''' After collapsing the filter panel, focus moves to the control after the first control of
        ''' the content panel. This assumes the content panel is a TableLayoutPanel holding at least
        ''' one control.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
            Return
        End Sub

        ''' <summary>
        ''' Expanding the panel puts focus on the first filter, so keyboard users can start typing
        ''' filter values at once.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()

        End Sub


        ''' <summary>
        ''' Shared pattern for each filter control: the filter button is shown only while the
        ''' filters are valid, the cached results are dropped, and once the screen is initialised
        ''' the content panel is hidden, so results that no longer match the filters are never
        ''' shown.
        ''' </summary>
        Public Sub TaxYearFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    Grid_DATA.CacheItem = Nothing
                    ' The check on IsInitialised stops filter values set during screen start-up
                    ' from hiding the content or clearing the filter flag.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Must come after the content panel visibility has been toggled.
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
        ''' Same steps as the tax year filter handler, applied to the office filter.
        ''' </summary>
        Public Sub OfficeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Must come after the content panel visibility has been toggled.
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
        ''' Same steps as the tax year filter handler, applied to the client status filter.
        ''' </summary>
        Public Sub ClientStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Must come after the content panel visibility has been toggled.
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
        ''' Same steps as the tax year filter handler, applied to the tax contact filter.
        ''' </summary>
        Public Sub TaxContactUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Must come after the content panel visibility has been toggled.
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
        ''' Same steps as the other filter handlers, but triggered on every text change of the
        ''' search box, so each keystroke clears the cache and hides the results.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    ' Because the cache is now Nothing, the RefreshState call below sees no grid
                    ' data and hides the export button until the filter button reloads the data.
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Must come after the content panel visibility has been toggled.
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
        ''' Remembers the modal state last applied. It starts as False, so the wide permission
        ''' changes below only run when the state actually flips, not on every edit.
        ''' </summary>
        Private _parentDirtyFlag As Boolean

        ''' <summary>
        ''' Derives the modal state from unsaved changes in the data binder or the grid. On each
        ''' change of that state it locks or unlocks the main form and the filters. On every call it
        ''' sets the visibility of the save and cancel buttons.
        ''' </summary>
        Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

            With _cfg.Fields

                Dim parentModalPermissionType As PermissionType
                Dim complexModalPermissionType As PermissionType

                Dim isModal As Boolean = _cfg.DataBinder.IsDirty

                If _cfg.Fields.Grid.IsDirty Then
                    isModal = True

                End If

                Dim isValid As Boolean = True

                If Not Grid_IsValid() Then
                    isValid = False
                End If

                If isModal <> _parentDirtyFlag Then

                    _parentDirtyFlag = isModal

                    ' The main form is told the screen is modal, so other windows and menus can be
                    ' locked while edits are pending.
                    RalnoRo.WinForms.Base.App.MainForm.IsModal = isModal

                    ' In modal state the parent controls become read-only, while the filter, clear
                    ' and export buttons are hidden altogether, so the filters cannot be rerun
                    ' over unsaved edits.
                    If isModal Then
                        parentModalPermissionType = PermissionType.ReadOnly
                        complexModalPermissionType = PermissionType.Hidden
                    Else
                        parentModalPermissionType = PermissionType.Editable
                        complexModalPermissionType = PermissionType.Editable
                    End If

                    App.MainForm.SetNonActiveWindows(parentModalPermissionType)

                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = parentModalPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = parentModalPermissionType

                    .TaxYearFilterComboBox.ControlPermissions.ModalPermissionType = parentModalPermissionType
                    .OfficeIDFilterComboBox.ControlPermissions.ModalPermissionType = parentModalPermissionType
                    .ClientStatusIDFilterComboBox.ControlPermissions.ModalPermissionType = parentModalPermissionType
                    .TaxContactUIDFilterComboBox.ControlPermissions.ModalPermissionType = parentModalPermissionType
                    .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = parentModalPermissionType

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = complexModalPermissionType
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType = complexModalPermissionType

                    .ExportReportButton.ControlPermissions.ModalPermissionType = complexModalPermissionType

                    Fields.Grid_Columns.EditClientButton.ControlPermissions.ModalPermissionType = parentModalPermissionType

                End If

                ' Save needs both pending changes and a valid grid. For example, a dirty grid with
                ' one row whose validity flag is False keeps save hidden, while cancel stays
                ' visible.
                If isModal AndAlso isValid Then
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                Else
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                If isModal Then
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                Else
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' Permission types only take effect once applied, so the grid is applied last,
                ' after all modal values are set.
                .Grid.ApplyPermissionType()

            End With

        End Sub

        ''' <summary>
        ''' Reports whether the grid may be saved. A hidden grid or one with no data counts as
        ''' valid, so an empty screen never blocks the modal buttons.
        ''' </summary>
        Public Function Grid_IsValid() As Boolean

            Dim result As Boolean

            With _cfg.Fields

                If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Hidden OrElse .Grid.Data Is Nothing Then
                    result = True

                Else
                    ' Rows whose stored COLUMN_ISVALID flag is False mark the grid as invalid. The
                    ' flag is kept up to date by Grid_GridChanged.
                    Dim containsInvalidRows As Boolean = .Grid.Data.AsEnumerable.Any(Function(ByVal row As Data.DataRow) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))
                    Dim currentRow As GridRow = .Grid.CurrentRow(True)

                    ' When no stored flag is False but the grid is dirty, the current row is
                    ' checked again directly, because it may hold edits that have not yet passed
                    ' through Grid_GridChanged.
                    If Not containsInvalidRows AndAlso .Grid.IsDirty AndAlso (Not currentRow Is Nothing) Then
                        result = Grid_RowIsValid(currentRow)
                    Else
                        result = Not containsInvalidRows
                    End If

                End If

            End With

            Return result

        End Function

        ''' <summary>
        ''' Validity of one row: a missing row counts as invalid, and any row that exists is
        ''' reported as valid.
        ''' </summary>
        Public Function Grid_RowIsValid(ByVal row As GridRow) As Boolean

            With _cfg.Fields

                If row Is Nothing Then
                    Return False
                Else
                    Dim isDeleted As Boolean = CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED))
                    Return True
                End If

            End With

        End Function

#Region " Refresh State "

        ''' <summary>
        ''' The state computed by the last RefreshState call; it stays Nothing until RefreshState
        ''' has run once.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property
        Private _currentState As State

        ''' <summary>
        ''' Builds a State from whether the cached grid data is missing or empty according to
        ''' GeneralHelpers.IsEmpty.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields
                Return New State((Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data)))
            End With

        End Function

        ''' <summary>
        ''' Recomputes the state and applies state-based permissions to the grid tab and the export
        ''' button.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    _currentState = GetState()

                    ' State permissions are reset before being set again, so a Hidden set by an
                    ' earlier call does not remain once grid data arrives.
                    .GridTab.ControlPermissions.ResetState()
                    .ExportReportButton.ControlPermissions.ResetState()

                    ' Export needs loaded data, so the button is hidden whenever the cache holds
                    ' nothing to export.
                    If _currentState.HasNoGridData Then
                        .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    End If

                    .ExportReportButton.ControlPermissions.ApplyPermissionType()

                    .GridTab.ControlPermissions.ApplyPermissionType()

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

        ''' <summary>
        ''' Saves grid edits through the data binder, but only when the save button is currently
        ''' Editable, so calls from the shortcut keys obey the same rules as clicks.
        ''' </summary>
        Public Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim gridSavedOK As Boolean = True
            Dim additionalSuccess As Boolean = True

            With _cfg.Fields

                'IMPORTANT : The order of save calls here MUST allow foreign key dependencies to be respected.
                ' ie: detail data should be saved first.

                If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then

                    If gridSavedOK Then

                        If additionalSuccess Then
                            ' Grid_Save reports success as a Boolean, and that result decides
                            ' below whether the whole screen or only the grid is refreshed.
                            additionalSuccess = _cfg.DataBinder.Grid_Save()

                        End If

                        ' The error count is put into a message that tells the user to use the red
                        ' error icons on the failed rows.
                        If .Grid.HasError Then
                            .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                        Else
                            .Grid.SaveErrorMessage = Nothing
                        End If

                    End If

                    ' A successful save refreshes the whole screen. On failure only the grid is
                    ' reloaded, so row error flags stay visible, and the stored error message is
                    ' shown if the grid has errors.
                    If gridSavedOK And additionalSuccess Then
                        _cfg.Refresh()
                    ElseIf gridSavedOK Then
                        _cfg.DataBinder.Refresh_Grid()
                        If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Cancelling does a full screen refresh rather than reverting rows one by one.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                _cfg.Refresh()
            End With

        End Sub

        ''' <summary>
        ''' When focus leaves a grid that fails validation, a new row still being entered is
        ''' removed, so a partial row is not left behind.
        ''' </summary>
        Friend Sub Grid_Leave(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                If Not Grid_IsValid Then
                    If .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow Then
                        .Grid.DeleteCurrentRow()
                    End If
                End If

            End With

        End Sub

    End Class

End Namespace
