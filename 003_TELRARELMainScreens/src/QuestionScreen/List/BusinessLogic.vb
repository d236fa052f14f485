' Handles user actions on the question-screen list: keyboard shortcuts, grid edits, filter-combo
' changes, and save or cancel. Everything goes through the Configuration object given to the
' constructor, which holds the fields, data binder and refresh logic. Grid edits funnel into
' Grid_GridChanged, which stores each row's validity in COLUMN_ISVALID and then recomputes
' permissions, so Grid_IsValid can judge the whole grid from that column. Filter changes clear the
' cached grid data in Grid_DATA, and the grid is reloaded only by a later refresh. Saving writes
' through the data binder, runs a sort-order procedure after partial success, and then refreshes.
Imports Telerik.WinControls.UI
Imports TELRAREL.Common.DAL.Silos.QuestionScreen
Imports TELRAREL.Common.DAL.Framework
Imports System.Data.SqlClient
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls

Namespace QuestionScreen.List

    ''' <summary>
    ''' Stateless apart from the shared configuration and the last modal state applied, so one
    ''' instance can serve every event handler of the screen.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Shared screen configuration giving access to the fields, the DataBinder, the refresh and
        ''' abort logic, and the flags read and set here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Last dirty state pushed to the main form. It starts False, so a screen that is still
        ''' clean does not reapply the app-wide permissions on every grid change.
        ''' </summary>
        Private _modalWindowExists As Boolean

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region "KEYBOARD SHORTCUTS"

        ''' <summary>
        ''' Each shortcut checks its key, acts, and exits, so a single key press triggers at most
        ''' one action. F12 and F11 only move focus to the Save or Cancel button. The Alt
        ''' combinations also click the button, but only when its current permission is Enabled.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

            'To carry out actions based on key press from the user

            Try
                With _cfg

                    'SAVE
                    If e.KeyCode = Keys.F12 Then
                        ' Save and Cancel apply only on the tab named "Grid". On any other tab the
                        ' key is consumed without doing anything.
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            _cfg.Fields.GridSaveButton.Select()
                        End If

                        Exit Sub
                    End If

                    ' Comparison binds tighter than And, so this reads as Alt held and the key is
                    ' S. Because the F12 check runs first, Alt+F12 is handled as plain F12.
                    If e.Alt And e.KeyCode = Keys.S Then
                        If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "Grid" Then
                                .Fields.GridSaveButton.Select()
                                .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                            End If
                        End If

                        Exit Sub
                    End If

                    'CANCEL 
                    If e.KeyCode = Keys.F11 Then
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            _cfg.Fields.GridCancelButton.Select()
                        End If

                        Exit Sub
                    End If

                    If e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "Grid" Then
                                .Fields.GridCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If

                        Exit Sub
                    End If

                    'HIDE/SHOW FILTER PANEL 
                    If e.KeyCode = Keys.F4 Then
                        ' The width of the expanded filter panel's column shows its state: a width
                        ' of 0 means the panel is collapsed, so the expand button is highlighted;
                        ' otherwise the collapse button is.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If

                        Exit Sub
                    End If

                    'FILTER 
                    If e.Alt And e.KeyCode = Keys.F Then
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If

                        Exit Sub
                    End If

                    'CLEAR FILTER 
                    If e.Alt And e.KeyCode = Keys.L Then
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If

                        Exit Sub
                    End If

                End With

            Catch ex As Common.Structures.ScreenDataException
                ' Screen data errors pass their parameter text and user message on, so the
                ' critical-error handling can show details. Any other exception is passed on bare.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' This check also runs when no exception occurred here, so an abort flag already
                ' set on the configuration still ends in ScreenCriticalError.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#Region "GRID"

        ''' <summary>
        ''' The grid is initialised once, on first use. After that it is reloaded only when the
        ''' configuration has not finished initialising, the grid has unsaved edits, or the cached
        ''' grid data is no longer valid; otherwise the tab just shows what is already bound.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As System.Object, e As System.EventArgs)

            'Load and Populate this method as normal.
            'Not using optimistic locking for this screen, so the selected row does not need to be maintained.

            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()

                'This can't be called from DataBinder.Refresh_Grid() as the ControlPermissions of the grid
                '(Grid.Grid) is overwritten in DataBinder.SetControlPermissions when called from the base (Refresh_Grids())
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If

        End Sub

        ''' <summary>
        ''' Central point for every grid edit. The row's validity is stored in COLUMN_ISVALID before
        ''' permissions are recomputed, because Grid_IsValid reads that column across all rows. A
        ''' Nothing row skips storing and only refreshes permissions.
        ''' </summary>
        Public Sub Grid_GridChanged(sender As Object, row As GridRow)

            If row IsNot Nothing Then
                row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
            End If

            Grid_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.Grid.Name)

        End Sub

        ''' <summary>
        ''' A row with neither a QuestionScreenID nor a QuestionID is treated as brand new and takes
        ''' its QuestionID from the question filter. If no question is selected, the value stays
        ''' Nothing and the row fails no check here.
        ''' </summary>
        Public Sub Grid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)

            With _cfg.Fields
                If row.Value(Fields.Grid_Columns.QuestionScreenID) Is Nothing AndAlso
                    row.Value(Fields.Grid_Columns.QuestionID) Is Nothing Then

                    row.Value(Fields.Grid_Columns.QuestionID) = .QuestionIDFilterComboBox.SelectedValue

                End If

            End With 'f

        End Sub

        ''' <summary>
        ''' Sort buttons are matched by their column names. Any other button name falls through the
        ''' Select Case and does nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

            With _cfg.Fields

                Select Case buttonName

                    ' Delete works on the grid's CurrentRow, not on the row argument. A row that
                    ' is not newly added but has no QuestionScreenID is refused with a message and
                    ' left unchanged.
                    Case "GRID_DELETEBUTTON"


                        'ONLY DO VALIDATION WHEN NOT CURRENTLY DELETED OR UNDELETED (AS YOU ARE TRYING TO REMOVE THE DELETE STATUS OF ROW)
                        If Not .Grid.CurrentRow.IsAdded AndAlso
                           .Grid.CurrentRow.Value(Fields.Grid_Columns.QuestionScreenID) Is Nothing Then

                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                            Exit Sub

                        ' A row reaching this branch with no key has never been saved, so it is
                        ' removed from the grid outright rather than being flagged for deletion.
                        ElseIf .Grid.CurrentRow.Value(Fields.Grid_Columns.QuestionScreenID) Is Nothing OrElse
                           .Grid.CurrentRow.Value(Fields.Grid_Columns.QuestionScreenID) Is DBNull.Value Then

                            'for a new record, simply remove it if not wanted (an alternative to this would be to use an update buttonin the grid via the business logic which reveals an edit panel, this would mean it gets treated as an actual record)
                            .Grid.DeleteCurrentRow()

                        Else
                            ' Saved rows are only flagged, so pressing Delete again undeletes the
                            ' row. Grid_RowIsValid treats flagged rows as valid whatever their
                            ' other values.
                            .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)

                        End If

                        ' Repainting shows the new delete state. Setting IsDirty makes the screen
                        ' count as modified even though no cell editor was used.
                        .Grid.RepaintCurrentRow()
                        .Grid.IsDirty = True

                        ' If DeleteCurrentRow removed the row, this passes whatever row is now
                        ' current, or Nothing, in which case only permissions are refreshed.
                        Grid_GridChanged(.Grid, .Grid.CurrentRow)

                    ' SortUp and SortDown move rows inside the grid. They are then treated like
                    ' any edit so the Save and Cancel permissions follow.
                    Case Fields.Grid_Columns.COLUMN_SORTORDERUPBUTTON.ColumnName
                        .Grid.SortUp()

                        Grid_GridChanged(sender, row)

                    Case Fields.Grid_Columns.COLUMN_SORTORDERDOWNBUTTON.ColumnName
                        .Grid.SortDown()

                        Grid_GridChanged(sender, row)

                End Select

            End With

        End Sub

        ''' <summary>
        ''' Only a click on the error-button column of a row whose error flag is true shows
        ''' anything. Clicks anywhere else are ignored.
        ''' </summary>
        Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)

            With _cfg.Fields
                If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
                    ' Empty error text falls back to a generic message, so the user always gets a
                    ' dialog once the error flag is set.
                    If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)))
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If
                End If

            End With

        End Sub

#End Region

#Region "FILTER PANEL"

        ''' <summary>
        ''' Clearing the cached grid data forces the refresh to reload from the data layer with the
        ''' current filter values instead of reusing the previous result.
        ''' </summary>
        Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)
            ' Any validation you want to do before filtering
            Dim f As Fields = _cfg.Fields

            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()

        End Sub

        ''' <summary>
        ''' Resets every filter source (cache, spawn parameters and both combos) before refreshing.
        ''' The filter-clicked flag is set to False, unlike in FilterButton_Click.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)

            Dim f As Fields = _cfg.Fields

            Grid_DATA.CacheItem = Nothing
            'The SpawnParameters needs to be cleared as these fill the values in the ClearControlValues() on the DataBinder.vb function called from the below
            _cfg.SpawnParameters = New SpawnParameters()
            ' The WinScreen combo is cleared as well, because its choices depend on the selected
            ' question.
            f.QuestionIDFilterComboBox.SelectedValue = Nothing
            f.WinScreenIDFilterComboBox.SelectedValue = Nothing

            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()

        End Sub

        ''' <summary>
        ''' After collapsing, focus moves to the first control of the content panel. That panel must
        ''' be a TableLayoutPanel with at least one child, otherwise the DirectCast or Controls(0)
        ''' throws.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)

            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

        End Sub

        ''' <summary>
        ''' Mirror of the collapse handler: after expanding, focus goes to the first filter control
        ''' so the user can type straight away.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)

            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()

        End Sub

#End Region

#Region "FILTER CONTROLS"

        ''' <summary>
        ''' Changing the question drives the dependent WinScreen combo. The filter button is
        ''' re-enabled or disabled from the data binder's filter check, the dependent combo is reset
        ''' and reloaded for the new question, and the currently shown grid is cleared.
        ''' </summary>
        Public Sub QuestionIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Dim f As Fields = _cfg.Fields

            Try
                If _cfg.DataBinder.Filters_IsValid Then
                    f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Any WinScreen chosen for the previous question is dropped before the list is
                ' reloaded, so a stale pairing cannot reach the filter.
                f.WinScreenIDFilterComboBox.SelectedValue = Nothing
                ' This looks up the Parent Combos values.

                If f.QuestionIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' The WinScreen list for the selected question is fetched and kept in
                    ' FILTER_PANEL_DATA. A failed result is raised as a ScreenDataException, which
                    ' the Catch below turns into abort-and-close.
                    FILTER_PANEL_DATA.WinScreenID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.WinScreen.Get(f.QuestionIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.WinScreenID_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.WinScreenID_CACHEITEM)

                    ' Events are suppressed while the combo is repopulated, so loading its items
                    ' does not fire change handlers part-way through. Suppression is turned off
                    ' again straight after Initialize.
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                    f.WinScreenIDFilterComboBox.Initialize(FILTER_PANEL_DATA.WinScreenID_CACHEITEM.Data, Common.DAL.Silos.WinScreen.Fields.WINSCREENID, Common.DAL.Silos.WinScreen.Fields.SCREENNAME)
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

                    ' The WinScreen combo can be edited only while a question is selected. With no
                    ' question it is emptied and made read-only.
                    f.WinScreenIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                Else
                    f.WinScreenIDFilterComboBox.Clear()
                    f.WinScreenIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

                End If

                ' Clear grid data.
                Grid_DATA.CacheItem = Nothing

                ' During initialisation or after a save, the change comes from the code rather
                ' than the user. In those cases the content panel is left alone, and only later
                ' changes by the user hide it and reset the filter-clicked flag.
                If _cfg.IsInitialised Then
                    ' Have to be careful here that all of this is not being
                    ' done during the initialise process OR post save.
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False) ' clears grid information
                End If


            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)


            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Same pattern as the question combo but with no dependants: it recomputes the filter
        ''' button, drops the cached grid data, and hides the content once the screen is
        ''' initialised.
        ''' </summary>
        Public Sub WinScreenIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Dim f As Fields = _cfg.Fields

            Try
                If _cfg.DataBinder.Filters_IsValid Then
                    f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Clear grid data.
                Grid_DATA.CacheItem = Nothing


                ' clear data.
                If _cfg.IsInitialised Then

                    ' Have to be careful here that all of this is not being
                    ' done during the initialise process OR post save.
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False) ' clears grid information

                End If


            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)


            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region


#Region "PERMISSIONS"

        ''' <summary>
        ''' The screen counts as dirty if either the data binder or the grid reports changes.
        ''' App-wide lockdown runs only when that state differs from _modalWindowExists. Save and
        ''' Cancel are recalculated on every call.
        ''' </summary>
        Public Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            Dim f As Fields = _cfg.Fields
            Dim isScreenDirty As Boolean = _cfg.DataBinder.IsDirty

            If _cfg.Fields.Grid.IsDirty Then
                isScreenDirty = True
            End If

            Dim isGridValid As Boolean = True
            If Not Grid_IsValid() Then
                isGridValid = False
            End If

            ' Example: the first edit turns dirty from False to True, so the main form goes modal,
            ' the other windows, menus and filter combos become read-only, and the filter buttons
            ' are disabled. Later edits skip this block until a refresh makes the screen clean
            ' again.
            If isScreenDirty <> _modalWindowExists Then
                _modalWindowExists = isScreenDirty

                App.MainForm.IsModal = isScreenDirty

                Dim modalPermissionType As PermissionType
                Dim filterPermissionType As PermissionType
                If isScreenDirty Then
                    modalPermissionType = PermissionType.ReadOnly
                    filterPermissionType = PermissionType.Disabled
                Else
                    modalPermissionType = PermissionType.Enabled
                    filterPermissionType = PermissionType.Enabled
                End If

                App.MainForm.SetNonActiveWindows(modalPermissionType)

                ' Leftmenu / TopMenu
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

                ' Filters
                f.QuestionIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                f.WinScreenIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType

                ' Filter Buttons
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = filterPermissionType
                f.FilterPanelClearButton.ControlPermissions.ModalPermissionType = filterPermissionType

            End If

            ' Save needs both changes and a valid grid. For example, an edit that leaves Caption
            ' empty gives dirty True and valid False, so Save is disabled while Cancel stays
            ' enabled.
            If isScreenDirty AndAlso isGridValid Then
                f.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                f.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            If isScreenDirty Then
                f.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                f.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Pushes the permission values set above onto the grid control itself.
            f.Grid.ApplyPermissionType()

            f = Nothing

        End Sub

        ''' <summary>
        ''' A disabled grid or a grid with no data counts as valid, so it never blocks saving.
        ''' </summary>
        Public Function Grid_IsValid() As Boolean

            Dim f As Fields = _cfg.Fields

            If f.Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse f.Grid.Data Is Nothing Then
                Return True
            Else

                ' Reads the stored COLUMN_ISVALID flag of every data row rather than re-validating
                ' each one. This is why Grid_GridChanged must store a row's result first.
                Dim hasRowsWhichAreNotValid As Boolean = f.Grid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Nullable(Of Boolean))(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))

                ' The stored flags can lag behind the row being edited. So when they show no
                ' invalid rows and the grid is dirty, the row returned by CurrentRow(True) is
                ' validated live and decides the result.
                Dim lastRow As GridRow = f.Grid.CurrentRow(True)
                If Not hasRowsWhichAreNotValid AndAlso f.Grid.IsDirty AndAlso lastRow IsNot Nothing Then
                    Return Grid_RowIsValid(lastRow)

                Else
                    Return Not hasRowsWhichAreNotValid

                End If

            End If

        End Function

        ''' <summary>
        ''' Rules for one row: Nothing is invalid, a row flagged for deletion is valid, and
        ''' otherwise WinScreenID, ScreenName and Caption must all have a value. For example, a row
        ''' with Caption missing returns False until it is flagged deleted. CBool of a missing
        ''' delete flag gives False, so such a row goes on to the field checks.
        ''' </summary>
        Public Function Grid_RowIsValid(row As GridRow) As Boolean

            Dim f As Fields = _cfg.Fields

            If row Is Nothing Then
                Return False
            ElseIf CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) = True Then
                ' This row is marked for delete, so it is considered valid
                Return True
            ElseIf row.ValidationValue(Fields.Grid_Columns.WinScreenID) Is Nothing Then
                Return False
            ElseIf row.ValidationValue(Fields.Grid_Columns.ScreenName) Is Nothing Then
                Return False
            ElseIf row.ValidationValue(Fields.Grid_Columns.Caption) Is Nothing Then
                Return False
            Else
                Return True
            End If

        End Function

#End Region

#Region "SAVE AND CANCEL"

        ''' <summary>
        ''' Runs only while the Save button is enabled, so the keyboard shortcut and the button
        ''' share the same gate. The data binder performs the save, and the grid reports partial
        ''' success, errors and the error count.
        ''' </summary>
        Public Sub GridSaveButton_Click(sender As System.Object, e As System.EventArgs)

            Dim validationSuccess As Boolean = True
            Dim saveSuccess As Boolean = True
            Dim partialSuccess As Boolean = False

            With _cfg.Fields

                If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                    If validationSuccess Then

                        If saveSuccess Then
                            saveSuccess = _cfg.DataBinder.Grid_Save()
                        End If

                        'Check for partial validations success
                        If .Grid.IsPartialSuccess Then
                            ' On partial success the sort-order procedure runs. PostSave refreshes
                            ' the screen itself before the save result is handled below.
                            partialSuccess = True
                        End If

                        'Generate save message
                        If .Grid.HasError Then
                            ' Example: with ErrorCount 2, the message starts "2 record(s) could
                            ' not be saved". The message is cleared when there are no errors, so
                            ' an old message is not shown again.
                            .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                        Else
                            .Grid.SaveErrorMessage = Nothing
                        End If

                    End If

                    If partialSuccess Then
                        _cfg.BusinessLogic.PostSave()
                    End If

                    ' Display validationSuccess and/or saveSuccess messages and/or refresh the screen if validationSuccess = True and saveSuccess = True
                    If validationSuccess And saveSuccess Then
                        ' Full success reloads the whole screen, which also resets the grid's
                        ' dirty state and, through the permissions, the modal lockdown.
                        _cfg.Refresh()

                    ElseIf validationSuccess Then
                        ' This is to show the save errors 
                        _cfg.DataBinder.Refresh_Grid()
                        ' After a failed save only the grid is rebound, so the rows with errors
                        ' and their error icons stay visible. The summary message is shown only
                        ' when the grid reports errors.
                        If .Grid.HasError Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
                        End If
                    End If

                End If 'Save button enabled?

            End With 'f

        End Sub

        ''' <summary>
        ''' Cancel does not undo edits row by row. It only calls the configuration's Refresh.
        ''' </summary>
        Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)

            Dim f As Fields = _cfg.Fields

            _cfg.Refresh()

        End Sub

        ''' <summary>
        ''' When focus leaves an invalid grid, only a current row that is a new row is removed.
        ''' Existing rows keep their edits and their invalid state.
        ''' </summary>
        Friend Sub Grid_Leave(sender As System.Object, e As System.EventArgs)

            Dim f As Fields = _cfg.Fields

            If Not Grid_IsValid() Then
                'Deadly if current row does 
                'NOT exist in the grid
                If f.Grid.CurrentRow Is Nothing Then
                Else
                    'We only want to get rid of the
                    'NEW row
                    If f.Grid.CurrentRow.IsNewRow Then
                        ' currentrow is an added row
                        f.Grid.DeleteCurrentRow()
                    End If
                End If
            End If

            f = Nothing

        End Sub


        ''' <summary>
        ''' Runs the QuestionScreen_SortOrder procedure, reports any failure to the user, refreshes
        ''' the screen, and returns whether the procedure succeeded.
        ''' </summary>
        Friend Function PostSave() As Boolean

            Dim f As Fields = _cfg.Fields
            '   applies any business logic if the function is successful
            Dim success As Boolean = True

            Dim opRes As ProcResult

            'Execute the stored procedure
            opRes = Common.Helpers.RENNONOR.DataLayer.QuestionScreen_SortOrder.Execute()

            If Not opRes.Success Then
                success = False

                ' Only failures that are not validation failures are logged as screen errors. The
                ' user sees the procedure's message in both cases.
                If opRes.IsNotValidation Then
                    MainForm.LogScreenProcResultError(opRes)
                End If

                MessageBoxHelper.ShowOK(opRes.UserErrorMessage(Nothing, Nothing))
            End If

            ' The refresh happens whether or not the procedure succeeded, so the grid always
            ' reflects the saved data afterwards.
            _cfg.Refresh()

            Return success
        End Function

#End Region

    End Class

End Namespace
