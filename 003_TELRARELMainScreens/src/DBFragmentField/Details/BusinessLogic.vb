' Drives a four-tab details screen: keyboard shortcuts, grid reloads triggered by tabs and
' filters, grid button and cell events, per-tab dirty tracking that locks the rest of the
' application while edits are pending, row validation, and saving. Every handler reaches controls,
' the data binder and screen flags through the Configuration given to the constructor, which is
' the only shared state apart from three per-tab dirty flags. Grid events first store each row's
' validity in its ISVALID column and then call the tab's RefreshControlPermissions. That method
' reads those flags through the grid's IsValid function to decide whether Save is enabled. Filter
' handlers drop the cached grid data before anything reloads, and cancelling, successful saves and
' filter actions all end in Configuration.Refresh.
Option Explicit On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL

Namespace DBFragmentField.Details
    ''' <summary>
    ''' Holds no data of its own apart from the configuration reference and the three last-applied
    ''' dirty flags used by the RefreshControlPermissions methods.
    ''' </summary>
    Public Class BusinessLogic
        ''' <summary>
        ''' Set once in the constructor and never replaced; every member reads the Fields, the
        ''' DataBinder and the screen flags through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' A tab switch reloads the whole screen through Configuration.Refresh rather than only the
        ''' newly selected tab's grid.
        ''' </summary>
        Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
            _cfg.Refresh()
        End Sub

        ''' <summary>
        ''' Maps keyboard shortcuts to buttons on the selected tab. F12 and F11 only move focus to
        ''' that tab's Save or Cancel button. Alt+S and Alt+C also run the click handler, but only
        ''' when the button's current permission is Enabled. Each branch returns once it matches, so
        ''' one key press triggers at most one shortcut.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    'SAVE ALL
                    If e.KeyCode = Keys.F12 Then
                        ' The selected tab is matched by the same string names that
                        ' SetScreenTabModalPermissionType uses. No branch covers the Fragment tab,
                        ' so F12 there selects nothing but still returns.
                        If .Fields.Tabs.SelectedTab = "DBFragmentField" Then _cfg.Fields.DBFragmentFieldSaveButton.Select()
                        If .Fields.Tabs.SelectedTab = "CCHTaxReturnWorksheetSection" Then _cfg.Fields.CCHTaxReturnWorksheetSectionSaveButton.Select()
                        If .Fields.Tabs.SelectedTab = "CCHTaxReturnField" Then _cfg.Fields.CCHTaxReturnFieldSaveButton.Select()
                        Return
                    End If
                    If e.Alt And e.KeyCode = Keys.S Then
                        ' Each of the three checks also requires a different selected tab, so at
                        ' most one save runs. The permission check matches the one inside the save
                        ' handler, which ignores the call when Save is not Enabled anyway.
                        If .Fields.DBFragmentFieldSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "DBFragmentField" Then .Fields.DBFragmentFieldSaveButton.Select() : .BusinessLogic.DBFragmentFieldSaveButton_Click(Nothing, Nothing)
                        If .Fields.CCHTaxReturnWorksheetSectionSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "CCHTaxReturnWorksheetSection" Then .Fields.CCHTaxReturnWorksheetSectionSaveButton.Select() : .BusinessLogic.CCHTaxReturnWorksheetSectionSaveButton_Click(Nothing, Nothing)
                        If .Fields.CCHTaxReturnFieldSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "CCHTaxReturnField" Then .Fields.CCHTaxReturnFieldSaveButton.Select() : .BusinessLogic.CCHTaxReturnFieldSaveButton_Click(Nothing, Nothing)
                        Return
                    End If
                    'CANCEL ALL
                    If e.KeyCode = Keys.F11 Then
                        If .Fields.Tabs.SelectedTab = "DBFragmentField" Then _cfg.Fields.DBFragmentFieldCancelButton.Select()
                        If .Fields.Tabs.SelectedTab = "CCHTaxReturnWorksheetSection" Then _cfg.Fields.CCHTaxReturnWorksheetSectionCancelButton.Select()
                        If .Fields.Tabs.SelectedTab = "CCHTaxReturnField" Then _cfg.Fields.CCHTaxReturnFieldCancelButton.Select()
                        Return
                    End If
                    If e.Alt And e.KeyCode = Keys.C Then
                        ' All three tabs route to the single CancelButton_Click, which reloads the
                        ' whole screen. Only the focused button differs from tab to tab.
                        If .Fields.DBFragmentFieldCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "DBFragmentField" Then .Fields.DBFragmentFieldCancelButton.Select() : .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        If .Fields.CCHTaxReturnWorksheetSectionCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "CCHTaxReturnWorksheetSection" Then .Fields.CCHTaxReturnWorksheetSectionCancelButton.Select() : .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        If .Fields.CCHTaxReturnFieldCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "CCHTaxReturnField" Then .Fields.CCHTaxReturnFieldCancelButton.Select() : .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        Return
                    End If
                    'EXPAND/COLLAPSE FILTER PANEL
                    If e.KeyCode = Keys.F4 Then
                        ' A zero-width expanded-filter column means the panel is currently
                        ' collapsed, so F4 highlights the expand button. Otherwise it highlights
                        ' the collapse button. The click handlers are not called directly here.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Return
                    End If
                    'FILTER
                    If e.Alt And e.KeyCode = Keys.F Then
                        ' Alt+F works only while the Filter button's current permission is
                        ' Enabled. The filter combo handler and the RefreshControlPermissions
                        ' methods both change that permission.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then .Fields.FilterPanelFilterButton.Select() : .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        Return
                    End If
                    'CLEAR
                    If e.Alt And e.KeyCode = Keys.L Then
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then .Fields.FilterPanelClearButton.Select() : .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        Return
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The critical-error report runs only when one of the catches, or an earlier step,
                ' has set the abort flag. An ordinary key press that matches nothing leaves the
                ' screen untouched.
                If _cfg.IsAbortAndClose = True Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#Region "TAB REFRESH / PAINT"

        ''' <summary>
        ''' Initialises the grid on first use, then rebinds it only while the screen is still
        ''' initialising, when the grid has unsaved edits, or when its cached data is no longer
        ''' valid. Otherwise the rows already shown are kept. The optional parameters let this serve
        ''' both as an event handler and as a direct call.
        ''' </summary>
        Public Sub RefreshGrids_FragmentTab(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)
            If _cfg.Fields.FragmentGrid.IsInitialised = False Then _cfg.Fields.FragmentGrid.Initialise()
            If Not _cfg.IsInitialised OrElse _cfg.Fields.FragmentGrid.IsDirty OrElse Not FragmentGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_FragmentGrid()
                _cfg.Fields.FragmentGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub

        ''' <summary>
        ''' Unlike the other tabs, this one depends on tab-level filters. Nothing happens while a
        ''' screen-wide tab-filter refresh is running or while TabFilterEventTally still counts
        ''' pending filter events, so a reload requested in the middle of applying a filter change
        ''' is skipped.
        ''' </summary>
        Public Sub RefreshGrids_DBFragmentFieldTab(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)
            If Not _cfg.IsScreenTabFilterRefreshInProgress AndAlso Not _cfg.TabFilterEventTally.HasEvents Then
                If _cfg.DataBinder.DBFragmentFieldTabFilters_IsValid Then
                    If _cfg.Fields.DBFragmentFieldGrid.IsInitialised = False Then _cfg.Fields.DBFragmentFieldGrid.Initialise()
                    If Not _cfg.IsInitialised OrElse _cfg.Fields.DBFragmentFieldGrid.IsDirty OrElse Not DBFragmentFieldGrid_DATA.IsValid Then
                        _cfg.DataBinder.Refresh_DBFragmentFieldGrid()
                        _cfg.Fields.DBFragmentFieldGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    End If
                Else
                    ' When the tab filters are invalid, the grid is emptied and disabled instead
                    ' of queried. DBFragmentFieldGrid_IsValid treats a disabled grid as valid, so
                    ' this state cannot block saving.
                    _cfg.Fields.DBFragmentFieldGrid.Clear()
                    _cfg.Fields.DBFragmentFieldGrid.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same lazy-initialise and conditional-rebind rule as the Fragment tab, with no filter
        ''' guard.
        ''' </summary>
        Public Sub RefreshGrids_CCHTaxReturnWorksheetSectionTab(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)
            If _cfg.Fields.CCHTaxReturnWorksheetSectionGrid.IsInitialised = False Then _cfg.Fields.CCHTaxReturnWorksheetSectionGrid.Initialise()
            If Not _cfg.IsInitialised OrElse _cfg.Fields.CCHTaxReturnWorksheetSectionGrid.IsDirty OrElse Not CCHTaxReturnWorksheetSectionGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_CCHTaxReturnWorksheetSectionGrid()
                _cfg.Fields.CCHTaxReturnWorksheetSectionGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub

        ''' <summary>
        ''' Same lazy-initialise and conditional-rebind rule as the Fragment tab, applied to the
        ''' tax-return field grid.
        ''' </summary>
        Public Sub RefreshGrids_CCHTaxReturnFieldTab(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)
            If _cfg.Fields.CCHTaxReturnFieldGrid.IsInitialised = False Then _cfg.Fields.CCHTaxReturnFieldGrid.Initialise()
            If Not _cfg.IsInitialised OrElse _cfg.Fields.CCHTaxReturnFieldGrid.IsDirty OrElse Not CCHTaxReturnFieldGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_CCHTaxReturnFieldGrid()
                _cfg.Fields.CCHTaxReturnFieldGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub

#End Region

#Region "GRID EVENTS"

        ''' <summary>
        ''' The row's validity is written into its ISVALID column before permissions are refreshed,
        ''' because DBFragmentFieldGrid_IsValid decides by scanning that column across all rows.
        ''' Doing it afterwards would let the Save button reflect the previous value. A null row
        ''' skips the store but still refreshes permissions.
        ''' </summary>
        Public Sub DBFragmentFieldGrid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
            If row IsNot Nothing Then row.Value(Fields.DBFragmentFieldGrid_Columns.COLUMN_ISVALID) = DBFragmentFieldGrid_RowIsValid(row)
            DBFragmentField_RefreshControlPermissions(UserInteractionType.ControlText, _cfg.Fields.DBFragmentFieldGrid.Name)
        End Sub

        Public Sub CCHTaxReturnWorksheetSectionGrid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
            If row IsNot Nothing Then row.Value(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ISVALID) = CCHTaxReturnWorksheetSectionGrid_RowIsValid(row)
            CCHTaxReturnWorksheetSection_RefreshControlPermissions(UserInteractionType.ControlText, _cfg.Fields.CCHTaxReturnWorksheetSectionGrid.Name)
        End Sub

        Public Sub CCHTaxReturnFieldGrid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
            If row IsNot Nothing Then row.Value(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ISVALID) = CCHTaxReturnFieldGrid_RowIsValid(row)
            CCHTaxReturnField_RefreshControlPermissions(UserInteractionType.ControlText, _cfg.Fields.CCHTaxReturnFieldGrid.Name)
        End Sub

        ''' <summary>
        ''' A change to FragmentID clears TaxReturnWorksheetSectionID, because the section choices
        ''' are loaded per fragment (see CellEditorInitialised). The recursive call passes the
        ''' section column, which is not FragmentID, so it stops after one level. A fragment change
        ''' therefore runs GridChanged three times: at entry, inside the recursive call, and after
        ''' it.
        ''' </summary>
        Public Sub CCHTaxReturnFieldGrid_CellValueChanged(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
            With _cfg.Fields
                CCHTaxReturnFieldGrid_GridChanged(sender, row)
                If column.ColumnName = Fields.CCHTaxReturnFieldGrid_Columns.FragmentID.ColumnName Then
                    row.Value(Fields.CCHTaxReturnFieldGrid_Columns.TaxReturnWorksheetSectionID) = Nothing
                    CCHTaxReturnFieldGrid_CellValueChanged(sender, Fields.CCHTaxReturnFieldGrid_Columns.TaxReturnWorksheetSectionID, row)
                    CCHTaxReturnFieldGrid_GridChanged(sender, row)
                End If
            End With
        End Sub

        Public Sub CCHTaxReturnWorksheetSectionGrid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
        End Sub

        Public Sub CCHTaxReturnFieldGrid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields
                ' Only the worksheet-section column needs its choices rebuilt when its editor
                ' opens. Other columns keep whatever their editor was given.
                If column.ColumnName = Fields.CCHTaxReturnFieldGrid_Columns.TaxReturnWorksheetSectionID.ColumnName Then
                    If row.Value(Fields.CCHTaxReturnFieldGrid_Columns.FragmentID) IsNot Nothing Then
                        ' Sections are fetched for the row's FragmentID. A failed result is raised
                        ' as a ScreenDataException built from that result instead of binding
                        ' partial data.
                        Dim cacheItem = RENNONOR.DataLayer.CCHTaxReturnWorksheetSection.Get(CType(row.Value(Fields.CCHTaxReturnFieldGrid_Columns.FragmentID), Integer?))
                        If cacheItem.Success = False Then Throw New ScreenDataException(cacheItem)
                        .CCHTaxReturnFieldGrid.RebindCombo(cacheItem.Data)
                    Else
                        ' With no fragment chosen, the combo is bound to Nothing, so no section
                        ' can be picked until a fragment is set.
                        .CCHTaxReturnFieldGrid.RebindCombo(Nothing)
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Opens the fragment editor dialog for the row's FragmentID and ignores rows that have no
        ''' ID. The screen reloads unless the dialog was cancelled. A cancelled dialog that reports
        ''' row-version validation still forces a reload.
        ''' </summary>
        Public Sub FragmentGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "FRAGMENTGRID_EDITFRAGMENTBUTTON"
                        Dim spawnParameters As TELRAREL.Main.Screens.Fragment.Editor.SpawnParameters
                        If row.Value(Fields.FragmentGrid_Columns.FragmentID) IsNot Nothing Then
                            spawnParameters = New TELRAREL.Main.Screens.Fragment.Editor.SpawnParameters()
                            spawnParameters.FragmentID = CType(row.Value(Fields.FragmentGrid_Columns.FragmentID), Integer?)
                            Dim result = App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.Fragment.Editor.Configuration), spawnParameters)
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                                _cfg.Refresh()
                            End If
                        End If
                End Select
            End With
        End Sub

        ''' <summary>
        ''' The edit case follows the same dialog-then-refresh rule as the fragment grid. The sort
        ''' buttons move rows with SortUp or SortDown and then rerun GridChanged, so the row's
        ''' validity and the tab's permissions are recomputed after the move.
        ''' </summary>
        Public Sub DBFragmentFieldGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "DBFRAGMENTFIELDGRID_EDITDBFRAGMENTFIELDBUTTON"
                        Dim spawnParameters As TELRAREL.Main.Screens.DBFragmentField.Editor.SpawnParameters
                        If row.Value(Fields.DBFragmentFieldGrid_Columns.FragmentFieldID) IsNot Nothing Then
                            spawnParameters = New TELRAREL.Main.Screens.DBFragmentField.Editor.SpawnParameters()
                            spawnParameters.FragmentFieldID = CType(row.Value(Fields.DBFragmentFieldGrid_Columns.FragmentFieldID), Integer?)
                            Dim result = App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.DBFragmentField.Editor.Configuration), spawnParameters)
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                                _cfg.Refresh()
                            End If
                        End If
                    Case Fields.DBFragmentFieldGrid_Columns.COLUMN_SORTORDERUPBUTTON.ColumnName
                        .DBFragmentFieldGrid.SortUp()
                        DBFragmentFieldGrid_GridChanged(sender, row)
                    Case Fields.DBFragmentFieldGrid_Columns.COLUMN_SORTORDERDOWNBUTTON.ColumnName
                        .DBFragmentFieldGrid.SortDown()
                        DBFragmentFieldGrid_GridChanged(sender, row)
                End Select
            End With
        End Sub

        Public Sub CCHTaxReturnWorksheetSectionGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "CCHTAXRETURNWORKSHEETSECTIONGRID_DELETEBUTTON"
                        ' An existing row (not newly added) with no key is refused with a message
                        ' and nothing changes. Rows added in the grid pass this check even when
                        ' their key is empty.
                        If Not .CCHTaxReturnWorksheetSectionGrid.CurrentRow.IsAdded AndAlso .CCHTaxReturnWorksheetSectionGrid.CurrentRow.Value(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.TaxReturnWorksheetSectionID) Is Nothing Then MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database") : Return
                        ' A key of Nothing or DBNull means the row was never saved, so it is
                        ' removed outright. For example, a freshly added row with no
                        ' TaxReturnWorksheetSectionID is deleted here rather than flagged.
                        If .CCHTaxReturnWorksheetSectionGrid.CurrentRow.Value(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.TaxReturnWorksheetSectionID) Is Nothing OrElse .CCHTaxReturnWorksheetSectionGrid.CurrentRow.Value(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.TaxReturnWorksheetSectionID) Is DBNull.Value Then
                            .CCHTaxReturnWorksheetSectionGrid.DeleteCurrentRow()
                        Else
                            ' Rows that already have a key are only flagged. Not flips the current
                            ' flag, so a second click on a row marked True sets it back to False,
                            ' undoing the delete. CCHTaxReturnWorksheetSectionGrid_RowIsValid
                            ' treats a flagged row as valid, so deleting a half-filled row does
                            ' not keep Save disabled.
                            .CCHTaxReturnWorksheetSectionGrid.CurrentRow.Value(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ISDELETED) = Not .CCHTaxReturnWorksheetSectionGrid.CurrentRow.Value(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ISDELETED)
                        End If
                        .CCHTaxReturnWorksheetSectionGrid.RepaintCurrentRow()
                        ' The grid is marked dirty explicitly so that the permission refresh in
                        ' GridChanged sees a pending change and enables Cancel, and enables Save
                        ' when the grid is valid.
                        .CCHTaxReturnWorksheetSectionGrid.IsDirty = True
                        CCHTaxReturnWorksheetSectionGrid_GridChanged(.CCHTaxReturnWorksheetSectionGrid, .CCHTaxReturnWorksheetSectionGrid.CurrentRow)
                    Case Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_SORTORDERUPBUTTON.ColumnName
                        .CCHTaxReturnWorksheetSectionGrid.SortUp()
                        CCHTaxReturnWorksheetSectionGrid_GridChanged(sender, row)
                    Case Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_SORTORDERDOWNBUTTON.ColumnName
                        .CCHTaxReturnWorksheetSectionGrid.SortDown()
                        CCHTaxReturnWorksheetSectionGrid_GridChanged(sender, row)
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Uses the same delete-or-toggle logic as the worksheet-section grid, keyed on
        ''' TaxReturnFieldID. No sort-button cases are handled for this grid.
        ''' </summary>
        Public Sub CCHTaxReturnFieldGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "CCHTAXRETURNFIELDGRID_DELETEBUTTON"
                        If Not .CCHTaxReturnFieldGrid.CurrentRow.IsAdded AndAlso .CCHTaxReturnFieldGrid.CurrentRow.Value(Fields.CCHTaxReturnFieldGrid_Columns.TaxReturnFieldID) Is Nothing Then MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database") : Return
                        If .CCHTaxReturnFieldGrid.CurrentRow.Value(Fields.CCHTaxReturnFieldGrid_Columns.TaxReturnFieldID) Is Nothing OrElse .CCHTaxReturnFieldGrid.CurrentRow.Value(Fields.CCHTaxReturnFieldGrid_Columns.TaxReturnFieldID) Is DBNull.Value Then
                            .CCHTaxReturnFieldGrid.DeleteCurrentRow()
                        Else
                            .CCHTaxReturnFieldGrid.CurrentRow.Value(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ISDELETED) = Not .CCHTaxReturnFieldGrid.CurrentRow.Value(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ISDELETED)
                        End If
                        .CCHTaxReturnFieldGrid.RepaintCurrentRow()
                        .CCHTaxReturnFieldGrid.IsDirty = True
                        CCHTaxReturnFieldGrid_GridChanged(.CCHTaxReturnFieldGrid, .CCHTaxReturnFieldGrid.CurrentRow)
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Shows something only when the click lands on the error-button column of a row whose
        ''' error flag is set. It shows the row's stored error text, or a fixed fallback when that
        ''' text is missing or empty. The save error message tells the user to click these icons.
        ''' </summary>
        Friend Sub DBFragmentFieldGrid_RowClick(ByVal sender As System.Object, ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                If column.Equals(Fields.DBFragmentFieldGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.DBFragmentFieldGrid_Columns.COLUMN_ERRORFLAG)) Then
                    If row.Value(Fields.DBFragmentFieldGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.DBFragmentFieldGrid_Columns.COLUMN_ERRORTEXT)))
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same error-icon behaviour as the DBFragmentField grid, reading this grid's error
        ''' columns.
        ''' </summary>
        Friend Sub CCHTaxReturnWorksheetSectionGrid_RowClick(ByVal sender As System.Object, ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                If column.Equals(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ERRORFLAG)) Then
                    If row.Value(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ERRORTEXT)))
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same error-icon behaviour, reading the tax-return field grid's error columns.
        ''' </summary>
        Friend Sub CCHTaxReturnFieldGrid_RowClick(ByVal sender As System.Object, ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                If column.Equals(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ERRORFLAG)) Then
                    If row.Value(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ERRORTEXT)))
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' A double-click acts as the edit button when that button is Enabled. It also acts as the
        ''' edit button when the button is ReadOnly but is neither a data action nor marked modal,
        ''' so opening the editor is still possible on a read-only button of that kind.
        ''' </summary>
        Friend Sub FragmentGrid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields
                If Fields.FragmentGrid_Columns.EditFragmentButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
                        OrElse (Fields.FragmentGrid_Columns.EditFragmentButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.FragmentGrid_Columns.EditFragmentButton.IsDataAction AndAlso Not Fields.FragmentGrid_Columns.EditFragmentButton.ControlPermissions.IsModal) Then
                    FragmentGrid_ButtonClick(sender, "FRAGMENTGRID_EDITFRAGMENTBUTTON", row)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same rule as FragmentGrid_RowDoubleClick, applied to the DBFragmentField edit button.
        ''' RefreshControlPermissions sets that button to ReadOnly while the tab is dirty.
        ''' </summary>
        Friend Sub DBFragmentFieldGrid_RowDoubleClick(ByVal sender As System.Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                If Fields.DBFragmentFieldGrid_Columns.EditDBFragmentFieldButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
                        OrElse (Fields.DBFragmentFieldGrid_Columns.EditDBFragmentFieldButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.DBFragmentFieldGrid_Columns.EditDBFragmentFieldButton.IsDataAction AndAlso Not Fields.DBFragmentFieldGrid_Columns.EditDBFragmentFieldButton.ControlPermissions.IsModal) Then
                    DBFragmentFieldGrid_ButtonClick(sender, "DBFRAGMENTFIELDGRID_EDITDBFRAGMENTFIELDBUTTON", row)
                End If
            End With
        End Sub

#End Region

#Region "FILTERS EVENTS"

        ''' <summary>
        ''' Drops the cached data of all four grids so the following Refresh reloads every tab under
        ''' the current filters. It also records that the filter has been applied.
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                FragmentGrid_DATA.CacheItem = Nothing
                DBFragmentFieldGrid_DATA.CacheItem = Nothing
                CCHTaxReturnWorksheetSectionGrid_DATA.CacheItem = Nothing
                CCHTaxReturnFieldGrid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Resets the spawn parameters and both filter combos before the caches are reloaded, so
        ''' the refresh runs without filters. Unlike FilterButton_Click, it clears
        ''' IsFilterButtonClicked.
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                FragmentGrid_DATA.CacheItem = Nothing
                DBFragmentFieldGrid_DATA.CacheItem = Nothing
                CCHTaxReturnWorksheetSectionGrid_DATA.CacheItem = Nothing
                CCHTaxReturnFieldGrid_DATA.CacheItem = Nothing
                _cfg.SpawnParameters = New SpawnParameters
                .FragmentIDFilterComboBox.SelectedValue = Nothing
                .DBFragmentField_ScreenControlIDFilterComboBox.SelectedValue = Nothing
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' After the collapse, focus moves to the first control of the content panel so keyboard
        ''' input does not stay in the hidden filter area.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
        End Sub

        ''' <summary>
        ''' After the expand, focus goes to the first filter control so the user can type a filter
        ''' immediately.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' The Filter button is enabled only while all filters are valid. Every grid cache is
        ''' dropped because all tabs depend on this filter. Once the screen is initialised, the
        ''' content is also hidden and the applied flag is cleared until Filter is pressed again.
        ''' During initialisation, only the button state and the caches change.
        ''' </summary>
        Public Sub FragmentIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    FragmentGrid_DATA.CacheItem = Nothing
                    DBFragmentFieldGrid_DATA.CacheItem = Nothing
                    CCHTaxReturnWorksheetSectionGrid_DATA.CacheItem = Nothing
                    CCHTaxReturnFieldGrid_DATA.CacheItem = Nothing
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
                If _cfg.IsAbortAndClose = True Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Only the DBFragmentField tab depends on this tab-level filter, so only its cache is
        ''' dropped and only that tab reloads, straight away and without hiding the content. The
        ''' tally goes up around the cache reset and back down before the reload, so the HasEvents
        ''' guard in RefreshGrids_DBFragmentFieldTab passes unless another filter change is still
        ''' being counted.
        ''' </summary>
        Public Sub DBFragmentField_ScreenControlIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.TabFilterEventTally.Increment()
                    DBFragmentFieldGrid_DATA.CacheItem = Nothing
                    _cfg.TabFilterEventTally.Decrement()
                    _cfg.BusinessLogic.RefreshGrids_DBFragmentFieldTab(sender, e)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose = True Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "REFRESH CONTROL PERMISSIONS"
        ''' <summary>
        ''' The dirty state last applied for this tab. The application-wide locking below runs again
        ''' only when the newly computed state differs from it, so repeated calls with no change
        ''' only update Save, Cancel and the grid.
        ''' </summary>
        Private _isDirty_DBFragmentField As Boolean
        ''' <summary>
        ''' The tab counts as dirty when either the data binder or the grid reports changes. A
        ''' change to dirty makes the main form modal, makes other windows, both menus, the other
        ''' tabs and the filter combos ReadOnly, and disables Filter and Clear. A return to clean
        ''' re-enables all of them. For example, a first edit locks once, and a second edit that
        ''' leaves a row invalid skips the locking but disables Save while Cancel stays Enabled.
        ''' userInteractionType and gridName are not read.
        ''' </summary>
        Public Sub DBFragmentField_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)
            With _cfg.Fields
                Dim isDirty = _cfg.DataBinder.IsDirty
                If _cfg.Fields.DBFragmentFieldGrid.IsDirty Then isDirty = True
                Dim isValid = True
                If Not DBFragmentFieldGrid_IsValid() Then isValid = False
                If isDirty <> _isDirty_DBFragmentField Then
                    _isDirty_DBFragmentField = isDirty
                    Dim modalPermissionType, lookupPermissionType As PermissionType
                    App.MainForm.IsModal = isDirty
                    If isDirty Then
                        modalPermissionType = PermissionType.ReadOnly
                        lookupPermissionType = PermissionType.Disabled
                    Else
                        modalPermissionType = PermissionType.Enabled
                        lookupPermissionType = PermissionType.Enabled
                    End If
                    'MACRO PERMISSIONS
                    App.MainForm.SetNonActiveWindows(modalPermissionType)
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    ' This tab's name is excluded, so the tab being edited stays usable while the
                    ' other three are set to the same permission.
                    SetScreenTabModalPermissionType("DBFragmentField", modalPermissionType)
                    .FragmentIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = lookupPermissionType
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType = lookupPermissionType
                    ' This version also sets the screen-control filter combo and the grid's edit
                    ' button. The other two tabs' versions leave those alone.
                    .DBFragmentField_ScreenControlIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    'GRID BUTTONS
                    Fields.DBFragmentFieldGrid_Columns.EditDBFragmentFieldButton.ControlPermissions.ModalPermissionType = modalPermissionType
                End If
                'BUTTON PERMISSIONS
                If isDirty AndAlso isValid Then
                    ' Save needs both pending changes and a valid grid. Cancel, below, needs only
                    ' pending changes.
                    .DBFragmentFieldSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .DBFragmentFieldSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                If isDirty Then
                    .DBFragmentFieldCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .DBFragmentFieldCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                ' Runs on every call, whether or not the dirty state changed, so the grid always
                ' reflects the latest Save and Cancel decisions.
                .DBFragmentFieldGrid.ApplyPermissionType()
            End With
        End Sub
        ''' <summary>
        ''' The last dirty state applied for the worksheet-section tab. It is kept separate from the
        ''' other tabs' flags.
        ''' </summary>
        Private _isDirty_CCHTaxReturnWorksheetSection As Boolean
        ''' <summary>
        ''' Same scheme as DBFragmentField_RefreshControlPermissions for the worksheet-section tab,
        ''' without the screen-control filter combo or any grid button. All three versions write the
        ''' same App.MainForm.IsModal, so the most recent tab whose state changed decides it.
        ''' </summary>
        Public Sub CCHTaxReturnWorksheetSection_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)
            With _cfg.Fields
                Dim isDirty = _cfg.DataBinder.IsDirty
                If _cfg.Fields.CCHTaxReturnWorksheetSectionGrid.IsDirty Then isDirty = True
                Dim isValid = True
                If Not CCHTaxReturnWorksheetSectionGrid_IsValid() Then isValid = False
                If isDirty <> _isDirty_CCHTaxReturnWorksheetSection Then
                    _isDirty_CCHTaxReturnWorksheetSection = isDirty
                    Dim modalPermissionType, lookupPermissionType As PermissionType
                    App.MainForm.IsModal = isDirty
                    If isDirty Then
                        modalPermissionType = PermissionType.ReadOnly
                        lookupPermissionType = PermissionType.Disabled
                    Else
                        modalPermissionType = PermissionType.Enabled
                        lookupPermissionType = PermissionType.Enabled
                    End If
                    'MACRO PERMISSIONS
                    App.MainForm.SetNonActiveWindows(modalPermissionType)
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    SetScreenTabModalPermissionType("CCHTaxReturnWorksheetSection", modalPermissionType)
                    .FragmentIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = lookupPermissionType
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType = lookupPermissionType
                End If
                'BUTTON PERMISSIONS
                If isDirty AndAlso isValid Then
                    .CCHTaxReturnWorksheetSectionSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .CCHTaxReturnWorksheetSectionSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                If isDirty Then
                    .CCHTaxReturnWorksheetSectionCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .CCHTaxReturnWorksheetSectionCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                .CCHTaxReturnWorksheetSectionGrid.ApplyPermissionType()
            End With
        End Sub
        ''' <summary>
        ''' The last dirty state applied for the tax-return field tab. It is kept separate from the
        ''' other tabs' flags.
        ''' </summary>
        Private _isDirty_CCHTaxReturnField As Boolean
        ''' <summary>
        ''' Same scheme as the worksheet-section version, using the tax-return field grid, its Save
        ''' and Cancel buttons, and its own validity check.
        ''' </summary>
        Public Sub CCHTaxReturnField_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)
            With _cfg.Fields
                Dim isDirty = _cfg.DataBinder.IsDirty
                If _cfg.Fields.CCHTaxReturnFieldGrid.IsDirty Then isDirty = True
                Dim isValid = True
                If Not CCHTaxReturnFieldGrid_IsValid() Then isValid = False
                If isDirty <> _isDirty_CCHTaxReturnField Then
                    _isDirty_CCHTaxReturnField = isDirty
                    Dim modalPermissionType, lookupPermissionType As PermissionType
                    App.MainForm.IsModal = isDirty
                    If isDirty Then
                        modalPermissionType = PermissionType.ReadOnly
                        lookupPermissionType = PermissionType.Disabled
                    Else
                        modalPermissionType = PermissionType.Enabled
                        lookupPermissionType = PermissionType.Enabled
                    End If
                    'MACRO PERMISSIONS
                    App.MainForm.SetNonActiveWindows(modalPermissionType)
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    SetScreenTabModalPermissionType("CCHTaxReturnField", modalPermissionType)
                    .FragmentIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = lookupPermissionType
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType = lookupPermissionType
                End If
                'BUTTON PERMISSIONS
                If isDirty AndAlso isValid Then
                    .CCHTaxReturnFieldSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .CCHTaxReturnFieldSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                If isDirty Then
                    .CCHTaxReturnFieldCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .CCHTaxReturnFieldCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                .CCHTaxReturnFieldGrid.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Applies the permission to every tab whose name differs from excludeScreenTab. A name
        ''' that matches none of the four applies it to all of them.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As PermissionType)
            With _cfg.Fields
                If excludeScreenTab <> "Fragment" Then .FragmentTab.ControlPermissions.ModalPermissionType = permissionType
                If excludeScreenTab <> "DBFragmentField" Then .DBFragmentFieldTab.ControlPermissions.ModalPermissionType = permissionType
                If excludeScreenTab <> "CCHTaxReturnWorksheetSection" Then .CCHTaxReturnWorksheetSectionTab.ControlPermissions.ModalPermissionType = permissionType
                If excludeScreenTab <> "CCHTaxReturnField" Then .CCHTaxReturnFieldTab.ControlPermissions.ModalPermissionType = permissionType
            End With
        End Sub

#End Region

#Region "VALIDATION"
        ''' <summary>
        ''' A disabled grid, or a grid with no data, is always valid, so an empty or filter-disabled
        ''' tab never blocks Save. If every stored flag is True and the grid is dirty, the current
        ''' row is checked again from its values. For example, three rows flagged True on a dirty
        ''' grid return that row's check, and one row flagged False returns False without it.
        ''' </summary>
        Public Function DBFragmentFieldGrid_IsValid() As Boolean
            With _cfg.Fields
                If .DBFragmentFieldGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .DBFragmentFieldGrid.Data Is Nothing Then Return True
                ' A missing validity flag counts as invalid: an empty Boolean? is read as
                ' False. A row that has never been checked therefore blocks saving.
                Dim hasInvalidRecords = .DBFragmentFieldGrid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Boolean?)(Fields.DBFragmentFieldGrid_Columns.COLUMN_ISVALID.ColumnName).GetValueOrDefault())
                Dim currentRow = .DBFragmentFieldGrid.CurrentRow(True)
                If Not hasInvalidRecords AndAlso .DBFragmentFieldGrid.IsDirty AndAlso currentRow IsNot Nothing Then
                    Return DBFragmentFieldGrid_RowIsValid(currentRow)
                End If
                Return Not hasInvalidRecords
            End With
        End Function
        ''' <summary>
        ''' Only a missing row fails here, because no cell of this grid is required. The grid's
        ''' validity therefore depends only on its stored ISVALID flags and the current-row
        ''' re-check.
        ''' </summary>
        Public Function DBFragmentFieldGrid_RowIsValid(ByVal row As GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then Return False

                Return True
            End With
        End Function
        Public Function CCHTaxReturnWorksheetSectionGrid_IsValid() As Boolean
            With _cfg.Fields
                If .CCHTaxReturnWorksheetSectionGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .CCHTaxReturnWorksheetSectionGrid.Data Is Nothing Then Return True
                Dim hasInvalidRecords = .CCHTaxReturnWorksheetSectionGrid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Boolean?)(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ISVALID.ColumnName).GetValueOrDefault())
                Dim currentRow = .CCHTaxReturnWorksheetSectionGrid.CurrentRow(True)
                If Not hasInvalidRecords AndAlso .CCHTaxReturnWorksheetSectionGrid.IsDirty AndAlso currentRow IsNot Nothing Then
                    Return CCHTaxReturnWorksheetSectionGrid_RowIsValid(currentRow)
                End If
                Return Not hasInvalidRecords
            End With
        End Function
        ''' <summary>
        ''' Deleted rows count as valid whatever their content, so a flagged row with blanks does
        ''' not block saving the rest. CBool reads a missing deletion flag as False. Every other row
        ''' needs a WorksheetSectionName.
        ''' </summary>
        Public Function CCHTaxReturnWorksheetSectionGrid_RowIsValid(ByVal row As GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then
                    Return False
                ElseIf CBool(row.ValidationValue(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.COLUMN_ISDELETED)) Then
                    Return True
                ElseIf row.ValidationValue(Fields.CCHTaxReturnWorksheetSectionGrid_Columns.WorksheetSectionName) Is Nothing Then
                    Return False
                End If
                Return True
            End With
        End Function
        Public Function CCHTaxReturnFieldGrid_IsValid() As Boolean
            With _cfg.Fields
                If .CCHTaxReturnFieldGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .CCHTaxReturnFieldGrid.Data Is Nothing Then Return True
                Dim hasInvalidRecords = .CCHTaxReturnFieldGrid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Boolean?)(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ISVALID.ColumnName).GetValueOrDefault())
                Dim currentRow = .CCHTaxReturnFieldGrid.CurrentRow(True)
                If Not hasInvalidRecords AndAlso .CCHTaxReturnFieldGrid.IsDirty AndAlso currentRow IsNot Nothing Then
                    Return CCHTaxReturnFieldGrid_RowIsValid(currentRow)
                End If
                Return Not hasInvalidRecords
            End With
        End Function
        ''' <summary>
        ''' Deleted rows are valid. Every other row needs both a worksheet section and a FieldName.
        ''' CCHTaxReturnFieldGrid_CellValueChanged sets the section to Nothing when the fragment
        ''' changes, after which this check needs a section to be chosen again.
        ''' </summary>
        Public Function CCHTaxReturnFieldGrid_RowIsValid(ByVal row As GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then
                    Return False
                ElseIf CBool(row.ValidationValue(Fields.CCHTaxReturnFieldGrid_Columns.COLUMN_ISDELETED)) Then
                    Return True
                ElseIf row.ValidationValue(Fields.CCHTaxReturnFieldGrid_Columns.TaxReturnWorksheetSectionID) Is Nothing Then
                    Return False
                ElseIf row.ValidationValue(Fields.CCHTaxReturnFieldGrid_Columns.FieldName) Is Nothing Then
                    Return False
                End If
                Return True
            End With
        End Function

#End Region

#Region "SAVE DATA"
        ''' <summary>
        ''' Acts only while the Save button is Enabled, which RefreshControlPermissions allows only
        ''' when the tab is dirty and valid. The same check covers calls from the Alt+S shortcut.
        ''' The data binder performs the save. A full success reloads the whole screen. A failure
        ''' rebinds only this grid and shows the error message when the grid reports errors.
        ''' </summary>
        Public Sub DBFragmentFieldSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim grid_OK As Boolean = True
            Dim save_OK As Boolean = True
            With _cfg.Fields
                If .DBFragmentFieldSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    If grid_OK Then
                        If save_OK Then
                            save_OK = _cfg.DataBinder.DBFragmentFieldGrid_Save()
                        End If
                        If .DBFragmentFieldGrid.IsPartialSuccess Then

                        End If
                        If .DBFragmentFieldGrid.HasError Then
                            ' The count comes from the grid after the save. For example, an
                            ' ErrorCount of 2 produces a message that begins "2 record(s) could
                            ' not be saved.", followed by the instruction to use the red error
                            ' icons.
                            .DBFragmentFieldGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .DBFragmentFieldGrid.ErrorCount)
                        Else
                            .DBFragmentFieldGrid.SaveErrorMessage = Nothing
                        End If
                    End If
                    If grid_OK And save_OK Then
                        _cfg.Refresh()
                    ElseIf grid_OK Then
                        _cfg.DataBinder.Refresh_DBFragmentFieldGrid()
                        If .DBFragmentFieldGrid.HasError Then MessageBoxHelper.ShowOK(.DBFragmentFieldGrid.SaveErrorMessage)
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same save flow as DBFragmentFieldSaveButton_Click, using the worksheet-section grid and
        ''' its data-binder save.
        ''' </summary>
        Public Sub CCHTaxReturnWorksheetSectionSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim grid_OK As Boolean = True
            Dim save_OK As Boolean = True
            With _cfg.Fields
                If .CCHTaxReturnWorksheetSectionSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    If grid_OK Then
                        If save_OK Then
                            save_OK = _cfg.DataBinder.CCHTaxReturnWorksheetSectionGrid_Save()
                        End If
                        If .CCHTaxReturnWorksheetSectionGrid.IsPartialSuccess Then

                        End If
                        If .CCHTaxReturnWorksheetSectionGrid.HasError Then
                            .CCHTaxReturnWorksheetSectionGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .CCHTaxReturnWorksheetSectionGrid.ErrorCount)
                        Else
                            .CCHTaxReturnWorksheetSectionGrid.SaveErrorMessage = Nothing
                        End If
                    End If
                    If grid_OK And save_OK Then
                        _cfg.Refresh()
                    ElseIf grid_OK Then
                        _cfg.DataBinder.Refresh_CCHTaxReturnWorksheetSectionGrid()
                        If .CCHTaxReturnWorksheetSectionGrid.HasError Then MessageBoxHelper.ShowOK(.CCHTaxReturnWorksheetSectionGrid.SaveErrorMessage)
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same save flow as DBFragmentFieldSaveButton_Click, using the tax-return field grid and
        ''' its data-binder save.
        ''' </summary>
        Public Sub CCHTaxReturnFieldSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim grid_OK As Boolean = True
            Dim save_OK As Boolean = True
            With _cfg.Fields
                If .CCHTaxReturnFieldSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    If grid_OK Then
                        If save_OK Then
                            save_OK = _cfg.DataBinder.CCHTaxReturnFieldGrid_Save()
                        End If
                        If .CCHTaxReturnFieldGrid.IsPartialSuccess Then

                        End If
                        If .CCHTaxReturnFieldGrid.HasError Then
                            .CCHTaxReturnFieldGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .CCHTaxReturnFieldGrid.ErrorCount)
                        Else
                            .CCHTaxReturnFieldGrid.SaveErrorMessage = Nothing
                        End If
                    End If
                    If grid_OK And save_OK Then
                        _cfg.Refresh()
                    ElseIf grid_OK Then
                        _cfg.DataBinder.Refresh_CCHTaxReturnFieldGrid()
                        If .CCHTaxReturnFieldGrid.HasError Then MessageBoxHelper.ShowOK(.CCHTaxReturnFieldGrid.SaveErrorMessage)
                    End If
                End If
            End With
        End Sub

#End Region

        ''' <summary>
        ''' Cancelling reloads the whole screen through Configuration.Refresh. All three tabs'
        ''' Cancel buttons and the Alt+C shortcut share this handler.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' When focus leaves while the grid is invalid and its current row reports IsNewRow, that
        ''' row is deleted so an incomplete new entry is discarded. Valid grids and existing rows
        ''' are left as they are.
        ''' </summary>
        Friend Sub DBFragmentFieldGrid_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                If Not DBFragmentFieldGrid_IsValid() AndAlso .DBFragmentFieldGrid.CurrentRow(False) IsNot Nothing AndAlso .DBFragmentFieldGrid.CurrentRow(False).IsNewRow Then
                    .DBFragmentFieldGrid.DeleteCurrentRow()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same leave rule, applied to the worksheet-section grid and its validity check.
        ''' </summary>
        Friend Sub CCHTaxReturnWorksheetSectionGrid_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                If Not CCHTaxReturnWorksheetSectionGrid_IsValid() AndAlso .CCHTaxReturnWorksheetSectionGrid.CurrentRow(False) IsNot Nothing AndAlso .CCHTaxReturnWorksheetSectionGrid.CurrentRow(False).IsNewRow Then
                    .CCHTaxReturnWorksheetSectionGrid.DeleteCurrentRow()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same leave rule, applied to the tax-return field grid and its validity check.
        ''' </summary>
        Friend Sub CCHTaxReturnFieldGrid_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                If Not CCHTaxReturnFieldGrid_IsValid() AndAlso .CCHTaxReturnFieldGrid.CurrentRow(False) IsNot Nothing AndAlso .CCHTaxReturnFieldGrid.CurrentRow(False).IsNewRow Then
                    .CCHTaxReturnFieldGrid.DeleteCurrentRow()
                End If
            End With
        End Sub

    End Class
End Namespace
