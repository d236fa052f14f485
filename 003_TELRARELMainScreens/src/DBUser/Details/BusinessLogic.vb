' Holds the screen logic for editing one DBUser record on three tabs: the main details, the
' team-role grid and the team-leave-allowance grid. Control events mark the shared DataBinder or a
' grid dirty and then call the matching *_RefreshControlPermissions method. That method uses the
' *_IsValid checks to enable Save and Cancel, and on each clean/dirty change it locks or unlocks
' the main form, its menus and the other tabs. RefreshState builds a State from the field values
' and applies the add/edit restrictions. Save, cancel and delete go through the configuration's
' DataBinder and end in a full refresh, a grid reload or closing the screen, while failing
' handlers set the configuration's abort-and-close flag, which their Finally block turns into a
' critical-error call on the main form.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo
Imports RalnoRo.WinForms.Helpers

Namespace DBUser.Details

    ''' <summary>
    ''' Every field, grid and data call is reached through _cfg, so an instance works only on the
    ''' screen whose configuration it was given. The only other state it keeps is the last computed
    ''' State.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' The owning screen's configuration, set once in the constructor. It supplies Fields,
        ''' DataBinder, BusinessLogic, Refresh and the abort-and-close state used by every handler
        ''' below.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Written only by RefreshState and read through CurrentState. It keeps its default value
        ''' until RefreshState has run once.
        ''' </summary>
        Private _currentState As State

        ''' <summary>
        ''' Returns the State from the latest RefreshState call without recomputing it, so it can
        ''' lag behind field edits until RefreshState runs again.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' Only stores the configuration; no control is touched until a handler is called.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Switching tabs reloads the whole screen through the configuration, not just the tab that
        ''' was selected.
        ''' </summary>
        Friend Sub TabChanged(sender As Object, e As EventArgs)
            _cfg.Refresh()
        End Sub

        ''' <summary>
        ''' Screen-wide shortcut handler. F7 and F8 both move focus from the active control and
        ''' differ only in the Boolean they pass. F12 and F11 only focus the selected tab's Save or
        ''' Cancel button. Alt+S and Alt+C also run the click logic, but only when that button
        ''' currently has Edit permission. Tabs are matched by the literal names "Main",
        ''' "DBUserTeamRole" and "TeamLeaveAllowance", so a tab with any other name gets no save or
        ''' cancel shortcut.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
            'MAR52274 - With KeyPreview set the parent form and the KeyDown behaviour is the same in all screens.
            'Screen shortcuts for new screens will require the ALT modifier.

            Try
                With _cfg

                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    ElseIf e.KeyCode = Keys.F12 Then
                        ' The three checks are separate Ifs, but SelectedTab holds one name, so at
                        ' most one Save button receives focus.
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            _cfg.Fields.MainSaveButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "DBUserTeamRole" Then
                            _cfg.Fields.DBUserTeamRoleSaveButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "TeamLeaveAllowance" Then
                            _cfg.Fields.TeamLeaveAllowanceSaveButton.Select()
                        End If

                    ElseIf e.Alt And e.KeyCode = Keys.S Then

                        ' Focus moves to the button before its handler runs, so the previously
                        ' focused editor loses focus first. The handler is then called directly
                        ' with Nothing for sender and e, which works because the save handlers
                        ' never read either argument. Example: on the Main tab with Save at Edit,
                        ' Alt+S focuses MainSaveButton and runs MainSaveButton_Click; with Save at
                        ' None nothing happens.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.DBUserTeamRoleSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit AndAlso .Fields.Tabs.SelectedTab = "DBUserTeamRole" Then
                            .Fields.DBUserTeamRoleSaveButton.Select()
                            .BusinessLogic.DBUserTeamRoleSaveButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.TeamLeaveAllowanceSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit AndAlso .Fields.Tabs.SelectedTab = "TeamLeaveAllowance" Then
                            .Fields.TeamLeaveAllowanceSaveButton.Select()
                            .BusinessLogic.TeamLeaveAllowanceSaveButton_Click(Nothing, Nothing)
                        End If
                        'focus to Save button and click it

                    ElseIf e.KeyCode = Keys.F11 Then
                        ' As with F12, this only moves focus; nothing is cancelled until the
                        ' button is actually pressed.
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            _cfg.Fields.MainCancelButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "DBUserTeamRole" Then
                            _cfg.Fields.DBUserTeamRoleCancelButton.Select()
                        End If
                        If .Fields.Tabs.SelectedTab = "TeamLeaveAllowance" Then
                            _cfg.Fields.TeamLeaveAllowanceCancelButton.Select()
                        End If

                    ElseIf e.Alt And e.KeyCode = Keys.C Then

                        ' Alt+C on every tab ends in the same CancelButton_Click, which does not
                        ' look at the tab. For an unsaved user it closes the screen; otherwise it
                        ' resets both grids' counts and reloads the whole screen.
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.DBUserTeamRoleCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit AndAlso .Fields.Tabs.SelectedTab = "DBUserTeamRole" Then
                            .Fields.DBUserTeamRoleCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.TeamLeaveAllowanceCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit AndAlso .Fields.Tabs.SelectedTab = "TeamLeaveAllowance" Then
                            .Fields.TeamLeaveAllowanceCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If

                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException carries parameter text and a user-facing message, so those
                ' are passed on as well; any other exception is passed on its own.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The Finally runs on every exit, so the critical-error call happens whenever the
                ' abort flag is set, including a flag that was set before this handler ran.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
            Exit Sub
        End Sub

        ''' <summary>
        ''' Loads the team-role grid on demand, with optional parameters so it can be wired as an
        ''' event handler or called directly. The grid control is initialised only the first time.
        ''' Its data is reloaded when the screen has not finished initialising, when the grid has
        ''' unsaved changes, or when the cached DBUserTeamRoleGrid_DATA reports itself invalid.
        ''' </summary>
        Public Sub RefreshGrids_DBUserTeamRoleTab(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)

            If Not _cfg.Fields.DBUserTeamRoleGrid.IsInitialised Then
                _cfg.Fields.DBUserTeamRoleGrid.Initialise()
            End If

            If Not _cfg.IsInitialised OrElse _cfg.Fields.DBUserTeamRoleGrid.IsDirty OrElse Not DBUserTeamRoleGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_DBUserTeamRoleGrid()
                ' Each reload gives the grid Edit as its dependency permission, which is the route
                ' the notes in the refresh methods describe for grids to receive permission
                ' changes.
                _cfg.Fields.DBUserTeamRoleGrid.ControlPermissions.DependencyPermissionType = PermissionType.Edit
            End If

        End Sub

        ''' <summary>
        ''' Applies the same on-demand pattern as the team-role tab to the leave-allowance grid,
        ''' using TeamLeaveAllowanceGrid_DATA to decide whether a reload is due.
        ''' </summary>
        Public Sub RefreshGrids_TeamLeaveAllowanceTab(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)

            If Not _cfg.Fields.TeamLeaveAllowanceGrid.IsInitialised Then
                _cfg.Fields.TeamLeaveAllowanceGrid.Initialise()
            End If

            If Not _cfg.IsInitialised OrElse _cfg.Fields.TeamLeaveAllowanceGrid.IsDirty OrElse Not TeamLeaveAllowanceGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_TeamLeaveAllowanceGrid()
                _cfg.Fields.TeamLeaveAllowanceGrid.ControlPermissions.DependencyPermissionType = PermissionType.Edit
            End If


        End Sub

        ''' <summary>
        ''' Stores the row's validity in its hidden COLUMN_ISVALID column, so
        ''' DBUserTeamRoleGrid_IsValid can scan the flags instead of revalidating every row. It then
        ''' recomputes Save and Cancel for the tab. A Nothing row skips the flag update but still
        ''' refreshes permissions.
        ''' </summary>
        Public Sub DBUserTeamRoleGrid_GridChanged(sender As Object, row As GridRow)
            If row IsNot Nothing Then
                row.Value(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ISVALID) = DBUserTeamRoleGrid_RowIsValid(row)
            End If
            DBUserTeamRole_RefreshControlPermissions(UserInteractionType.GridChanged, _cfg.Fields.DBUserTeamRoleGrid.Name)
        End Sub

        ''' <summary>
        ''' Applies the same flag-and-refresh step to the leave-allowance grid. The flag written
        ''' here is what TeamLeaveAllowanceGrid_IsValid scans.
        ''' </summary>
        Public Sub TeamLeaveAllowanceGrid_GridChanged(sender As Object, row As GridRow)
            If row IsNot Nothing Then
                row.Value(Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_ISVALID) = TeamLeaveAllowanceGrid_RowIsValid(row)
            End If
            TeamLeaveAllowance_RefreshControlPermissions(UserInteractionType.GridChanged, _cfg.Fields.TeamLeaveAllowanceGrid.Name)
        End Sub

        ''' <summary>
        ''' Runs as a cell editor opens and fills in values that come from the screen rather than
        ''' from the user. There is no Try/Catch here, so a failed lookup's ScreenDataException goes
        ''' back to whatever raised the event.
        ''' </summary>
        Public Sub DBUserTeamRoleGrid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)

            Dim s As Fields = _cfg.Fields

            'ENSURE GRID DEFAULT VALUES WHICH COME FROM CONTROLS ON THIS SCREEN ARE SET BY ENTERING OF EACH ROW
            If row.Value(Fields.DBUserTeamRoleGrid_Columns.DBUserTeamRoleID) Is Nothing AndAlso row.Value(Fields.DBUserTeamRoleGrid_Columns.DBUserID) Is Nothing Then
                ' A row with neither its own ID nor a DBUserID is treated as freshly entered and
                ' linked to the user on screen. Rows that already carry either value are left
                ' alone, so an existing row is never reassigned to another user.
                row.Value(Fields.DBUserTeamRoleGrid_Columns.DBUserID) = s.DBUserID
            End If

            'TaxAuthority
            If (column.ColumnName = Fields.DBUserTeamRoleGrid_Columns.TaxAuthorityID.ColumnName) AndAlso row.Value(Fields.DBUserTeamRoleGrid_Columns.DBUserTeamRoleID) Is Nothing Then
                ' Only rows without a DBUserTeamRoleID get the tax-authority dropdown rebound from
                ' the TaxAuthority lookup, and this happens each time that editor opens. Saved
                ' rows keep whatever list the grid already holds.
                Dim result As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxAuthority.Get(True, Nothing)
                If Not result.Success Then
                    ' A failed lookup is raised with its result attached, so the caller can report
                    ' the data layer's own error details.
                    Throw New ScreenDataException(result, False, False)
                End If
                s.DBUserTeamRoleGrid.RebindCombo(result.Data)
            End If

        End Sub

        ''' <summary>
        ''' Dispatches the grid's row buttons by name. Only the delete button is handled; any other
        ''' name does nothing.
        ''' </summary>
        Public Sub DBUserTeamRoleGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

            Dim s As Fields = _cfg.Fields

            Select Case buttonName

                Case "DBUSERTEAMROLEGRID_DELETEBUTTON"

                    ' A row that is neither marked as added nor carries an ID exists only in the
                    ' grid. It is refused with a message instead of being removed or flagged.
                    If Not s.DBUserTeamRoleGrid.CurrentRow(False).IsAdded AndAlso s.DBUserTeamRoleGrid.CurrentRow(False).Value(Fields.DBUserTeamRoleGrid_Columns.DBUserTeamRoleID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                        Return
                    End If

                    ' Two outcomes follow. An unsaved row (ID Nothing or DBNull) is removed from
                    ' the grid outright. A saved row has its COLUMN_ISDELETED flag flipped, so a
                    ' second click restores it. Example: a saved row with ID 12 is marked deleted
                    ' on the first click and unmarked on the second.
                    If s.DBUserTeamRoleGrid.CurrentRow(False).Value(Fields.DBUserTeamRoleGrid_Columns.DBUserTeamRoleID) Is Nothing OrElse s.DBUserTeamRoleGrid.CurrentRow(False).Value(Fields.DBUserTeamRoleGrid_Columns.DBUserTeamRoleID) Is DBNull.Value Then
                        'id is null - i.e. row is new so no need to save, just delete the row
                        s.DBUserTeamRoleGrid.DeleteCurrentRow()
                    Else
                        s.DBUserTeamRoleGrid.CurrentRow(False).Value(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ISDELETED) = Not s.DBUserTeamRoleGrid.CurrentRow(False).Value(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ISDELETED)
                    End If

                    ' After either change the row is redrawn, the grid is marked dirty, and
                    ' GridChanged recomputes the row's validity flag.
                    ' DBUserTeamRoleGrid_RowIsValid passes any deleted row, so flagging an
                    ' incomplete saved row stops it from blocking Save.
                    s.DBUserTeamRoleGrid.RepaintCurrentRow()
                    s.DBUserTeamRoleGrid.IsDirty = True
                    DBUserTeamRoleGrid_GridChanged(s.DBUserTeamRoleGrid, s.DBUserTeamRoleGrid.CurrentRow(False))

            End Select

        End Sub

        ''' <summary>
        ''' Opens related list screens for the clicked row, and only when the row has a LeaveYear.
        ''' The team-leave button passes LeaveYear and the row's DBUserID as the team member. The
        ''' team-holiday button passes LeaveYear as the holiday year together with the row's
        ''' LocationID.
        ''' </summary>
        Public Sub TeamLeaveAllowanceGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

            Dim s As Fields = _cfg.Fields

            Select Case buttonName

                Case "TEAMLEAVEALLOWANCEGRID_VIEWTEAMLEAVEBUTTON"

                    If row.Value(Fields.TeamLeaveAllowanceGrid_Columns.LeaveYear) IsNot Nothing Then
                        App.MainForm.OpenScreen(GetType(Screens.TeamLeave.List.Configuration), New Screens.TeamLeave.List.SpawnParameters() With {.LeaveYear = row.Value(Fields.TeamLeaveAllowanceGrid_Columns.LeaveYear), .TeamMemberUID = row.Value(Fields.TeamLeaveAllowanceGrid_Columns.DBUserID)}, False)
                    End If


                Case "TEAMLEAVEALLOWANCEGRID_VIEWTEAMHOLIDAYBUTTON"

                    If row.Value(Fields.TeamLeaveAllowanceGrid_Columns.LeaveYear) IsNot Nothing Then
                        App.MainForm.OpenScreen(GetType(Screens.TeamHoliday.List.Configuration), New Screens.TeamHoliday.List.SpawnParameters() With {.HolidayYear = row.Value(Fields.TeamLeaveAllowanceGrid_Columns.LeaveYear), .LocationID = row.Value(Fields.TeamLeaveAllowanceGrid_Columns.LocationID)}, False)
                    End If

            End Select

        End Sub

        ''' <summary>
        ''' Shows a row's stored save error when its error-button cell is clicked and its error flag
        ''' is set. Clicks on any other column are ignored.
        ''' </summary>
        Friend Sub DBUserTeamRoleGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)

            Dim s As Fields = _cfg.Fields

            If (column).Equals(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ERRORFLAG)) Then
                ' The comparison is against an empty string, and Visual Basic treats Nothing as
                ' equal to "" in string comparisons, so a Nothing error text also gets the
                ' fallback message.
                If row.Value(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(row.Value(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ERRORTEXT), False)
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Shows save errors for the leave-allowance grid in the same way, using its own
        ''' COLUMN_ERRORFLAG and COLUMN_ERRORTEXT cells.
        ''' </summary>
        Friend Sub TeamLeaveAllowanceGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)

            Dim s As Fields = _cfg.Fields

            If (column).Equals(Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_ERRORFLAG)) Then
                If row.Value(Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(row.Value(Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_ERRORTEXT), False)
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If
            End If

        End Sub

        ''' <summary>
        ''' A double-click acts like the View Team Leave button when the first item of the grid's
        ''' dropdown menu is usable: it has Edit, or it has Read and is neither a data action nor
        ''' modal. Example: an item at Read that is not a data action and not modal opens the
        ''' team-leave screen, while an item at None does nothing. The check reads the column
        ''' definition through the Fields type, not the clicked row.
        ''' </summary>
        Friend Sub TeamLeaveAllowanceGrid_RowDoubleClick(sender As Object, row As GridRow)

            Dim s As Fields = _cfg.Fields

            If (Fields.TeamLeaveAllowanceGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Edit) OrElse (Fields.TeamLeaveAllowanceGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Read AndAlso (Not Fields.TeamLeaveAllowanceGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso Not Fields.TeamLeaveAllowanceGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal)) Then
                TeamLeaveAllowanceGrid_ButtonClick(sender, "TEAMLEAVEALLOWANCEGRID_VIEWTEAMLEAVEBUTTON", row)
            End If

        End Sub

        ''' <summary>
        ''' The main-tab change handlers share one shape: mark the DataBinder dirty, then recompute
        ''' Main tab permissions, which can put the form into modal mode on the first edit.
        ''' Exceptions go to abort-and-close as in KeyDown. Main_IsValid does not check this combo,
        ''' so clearing it never disables Save.
        ''' </summary>
        Public Sub AlternativeLeaveApproverUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same dirty-and-refresh pattern. CAFNo is not checked by Main_IsValid, so
        ''' leaving it empty never blocks Save.
        ''' </summary>
        Public Sub CAFNoTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. CCHReportName is not checked by Main_IsValid, so leaving it
        ''' empty never blocks Save.
        ''' </summary>
        Public Sub CCHReportNameTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. The coach is not checked by Main_IsValid, so clearing it never
        ''' blocks Save.
        ''' </summary>
        Public Sub CoachUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. CPANo is not checked by Main_IsValid, so leaving it empty
        ''' never blocks Save.
        ''' </summary>
        Public Sub CPANoTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. The display name is required by Main_IsValid and is also used
        ''' in the confirmation text shown by PostSave after a new user is added.
        ''' </summary>
        Public Sub DisplayNameTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. The email address is required by Main_IsValid, so a Nothing
        ''' value keeps Main Save at None.
        ''' </summary>
        Public Sub EmailAddressTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. The end date is not checked by Main_IsValid, unlike the start
        ''' date.
        ''' </summary>
        Public Sub EndDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. The two-factor check box is not checked by Main_IsValid, so
        ''' toggling it only marks the binder dirty.
        ''' </summary>
        Public Sub HasTwoFactorCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. The active check box is not checked by Main_IsValid, so
        ''' toggling it only marks the binder dirty.
        ''' </summary>
        Public Sub IsActiveCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Unchecking the leave-approver box clears the alternative approver, so that value is
        ''' empty whenever the user is not an approver. RefreshState also makes that combo read-only
        ''' in this case, but only the next time RefreshState runs.
        ''' </summary>
        Public Sub IsLeaveApproverCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If .IsLeaveApproverCheckBox.IsChecked = False Then
                        .AlternativeLeaveApproverUIDComboBox.SelectedValue = Nothing
                    End If

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. The job title is required by Main_IsValid, so clearing it
        ''' disables Main Save.
        ''' </summary>
        Public Sub JobTitleIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. The leave approver is required by Main_IsValid, so clearing it
        ''' disables Main Save.
        ''' </summary>
        Public Sub LeaveApproverUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Choosing a location copies that location's default work pattern into the work-pattern
        ''' combo, overwriting any earlier choice. Clearing the location clears the work pattern
        ''' too. Both are required by Main_IsValid, so after clearing, Save stays disabled until
        ''' both are chosen again.
        ''' </summary>
        Public Sub LocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If .LocationIDComboBox.SelectedValue IsNot Nothing Then
                        .WorkPatternIDComboBox.SelectedValue = RENNONOR.DataLayer.Location.Get(False, .LocationIDComboBox.SelectedValue).GetSingleValue(Of Integer?)(DAL.Silos.Location.Fields.DEFAULTWORKPATTERNID, True)
                    Else
                        .WorkPatternIDComboBox.SelectedValue = Nothing
                    End If

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. The phone number is not checked by Main_IsValid, so leaving it
        ''' empty never blocks Save.
        ''' </summary>
        Public Sub PhoneNoTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. PTINNo is not checked by Main_IsValid, so leaving it empty
        ''' never blocks Save.
        ''' </summary>
        Public Sub PTINNoTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. The start date is required by Main_IsValid, so a missing value
        ''' keeps Main Save at None.
        ''' </summary>
        Public Sub StartDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. The user group is required by Main_IsValid, so clearing it
        ''' disables Main Save.
        ''' </summary>
        Public Sub UserGroupIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. The initials are required by Main_IsValid, so a Nothing value
        ''' keeps Main Save at None.
        ''' </summary>
        Public Sub UserInitialsTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. The user name is required by Main_IsValid, and RefreshState
        ''' makes it read-only once the user exists, so it normally changes only while adding.
        ''' </summary>
        Public Sub UserNameTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. The user role is required by Main_IsValid and feeds the client
        ''' flag in GetState, which makes the combo read-only for client roles.
        ''' </summary>
        Public Sub UserRoleIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. Working hours are not checked by Main_IsValid, so leaving them
        ''' empty never blocks Save.
        ''' </summary>
        Public Sub WorkingHoursTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Follows the same pattern. The work pattern is required by Main_IsValid and is also set
        ''' by the location handler, which triggers this handler when the combo raises its change
        ''' event.
        ''' </summary>
        Public Sub WorkPatternIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    'Refresh permissions - state can change too
                    Main_RefreshControlPermissions(UserInteractionType.ControlChanged)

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
        ''' Recomputes the Main tab's button permissions after any change. The global changes run
        ''' only when the dirty state flips. Example: on a clean saved user, the first keystroke
        ''' makes isDirty True while tabStateIsDirty is False. The main form becomes modal, other
        ''' windows, both menus and the other two tabs drop to Read, and Delete goes to None; later
        ''' calls while still dirty skip that block. When save or cancel leaves the binder clean,
        ''' the next call sets all of them back to Edit.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(Optional userInteractionType As UserInteractionType = UserInteractionType.None, Optional gridName As String = Nothing)

            ' This is a Static local, so its value survives between calls on the same instance and
            ' starts as False. A first call on a clean screen therefore changes nothing globally.
            Static tabStateIsDirty As Boolean
            Dim dataEntryPermissionType As PermissionType
            Dim cancelDeletePermissionType As PermissionType
            Dim screenFields As Fields = _cfg.Fields

            'State permissions
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim saveValid As Boolean = True

            'Add the child grid validation
            If Not Main_IsValid() Then
                saveValid = False
            End If

            If isDirty <> tabStateIsDirty Then
                tabStateIsDirty = isDirty
                App.MainForm.IsModal = isDirty

                If isDirty Then
                    dataEntryPermissionType = PermissionType.Read
                    cancelDeletePermissionType = PermissionType.None
                Else
                    dataEntryPermissionType = PermissionType.Edit
                    cancelDeletePermissionType = PermissionType.Edit
                End If
                App.MainForm.SetNonActiveWindows(dataEntryPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = dataEntryPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = dataEntryPermissionType
                SetScreenTabModalPermissionType("Main", dataEntryPermissionType)

                screenFields.DeleteButton.ControlPermissions.ModalPermissionType = cancelDeletePermissionType

            End If

            ' Save needs unsaved changes and a valid Main tab. Cancel stays available while dirty
            ' and also for a user without a DBUserID, so a new, untouched screen can still be
            ' cancelled and closed. Example: a clean existing user gets None for both buttons; a
            ' new user with blank fields gets Save None and Cancel Edit.
            If isDirty AndAlso saveValid Then
                screenFields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
            Else
                screenFields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If
            If isDirty OrElse Not screenFields.DBUserID.HasValue Then
                screenFields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
            Else
                screenFields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            ' Note to 1st Year Devs -
            ' Under the modal model, the grid will not respond to modal permissions through ApplyPermissionType.
            ' IsModal only works when it comes through as a dependency/child control. If you have control state modified by PermissionType.Edit,
            ' you'll need to set restrictions via if block logic and actively set control properties.

        End Sub

        ''' <summary>
        ''' Uses the same transition logic as Main_RefreshControlPermissions, with its own Static
        ''' flag. Save here depends on DBUserTeamRoleGrid_IsValid, and the grid re-applies its
        ''' permissions on every call.
        ''' </summary>
        Public Sub DBUserTeamRole_RefreshControlPermissions(Optional userInteractionType As UserInteractionType = UserInteractionType.None, Optional gridName As String = Nothing)

            Static tabStateIsDirty As Boolean
            Dim dataEntryPermissionType As PermissionType
            Dim cancelDeletePermissionType As PermissionType
            Dim screenFields As Fields = _cfg.Fields

            'State permissions
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            ' The tab counts as dirty when either the main DataBinder or the team-role grid is
            ' dirty, so pending main-tab edits also count here.
            If _cfg.Fields.DBUserTeamRoleGrid.IsDirty Then isDirty = True

            Dim saveValid As Boolean = True

            'Add the child grid validation
            If Not DBUserTeamRoleGrid_IsValid() Then
                saveValid = False
            End If

            If isDirty <> tabStateIsDirty Then
                tabStateIsDirty = isDirty
                App.MainForm.IsModal = isDirty

                If isDirty Then
                    dataEntryPermissionType = PermissionType.Read
                    cancelDeletePermissionType = PermissionType.None
                Else
                    dataEntryPermissionType = PermissionType.Edit
                    cancelDeletePermissionType = PermissionType.Edit
                End If
                App.MainForm.SetNonActiveWindows(dataEntryPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = dataEntryPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = dataEntryPermissionType
                SetScreenTabModalPermissionType("DBUserTeamRole", dataEntryPermissionType)

                screenFields.DeleteButton.ControlPermissions.ModalPermissionType = cancelDeletePermissionType

            End If

            If isDirty AndAlso saveValid Then
                screenFields.DBUserTeamRoleSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
            Else
                screenFields.DBUserTeamRoleSaveButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If
            If isDirty OrElse Not screenFields.DBUserID.HasValue Then
                screenFields.DBUserTeamRoleCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
            Else
                screenFields.DBUserTeamRoleCancelButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            ' Runs on every call, not only on transitions, because the grid does not pick up modal
            ' permissions by itself, as the note that follows explains.
            screenFields.DBUserTeamRoleGrid.ApplyPermissionType()

            ' Note to 1st Year Devs -
            ' Under the modal model, the grid will not respond to modal permissions through ApplyPermissionType.
            ' IsModal only works when it comes through as a dependency/child control. If you have control state modified by PermissionType.Edit,
            ' you'll need to set restrictions via if block logic and actively set control properties.

        End Sub

        ''' <summary>
        ''' Leave-allowance version of the same routine. Besides the shared transition steps, it
        ''' sets the grid's dropdown button to Read while dirty and back to Edit once clean;
        ''' TeamLeaveAllowanceGrid_RowDoubleClick checks the first item of that button's menu.
        ''' </summary>
        Public Sub TeamLeaveAllowance_RefreshControlPermissions(Optional userInteractionType As UserInteractionType = UserInteractionType.None, Optional gridName As String = Nothing)

            Static tabStateIsDirty As Boolean
            Dim dataEntryPermissionType As PermissionType
            Dim cancelDeletePermissionType As PermissionType
            Dim screenFields As Fields = _cfg.Fields

            'State permissions
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            If _cfg.Fields.TeamLeaveAllowanceGrid.IsDirty Then isDirty = True

            Dim saveValid As Boolean = True

            'Add the child grid validation
            If Not TeamLeaveAllowanceGrid_IsValid() Then
                saveValid = False
            End If

            If isDirty <> tabStateIsDirty Then
                tabStateIsDirty = isDirty
                App.MainForm.IsModal = isDirty

                If isDirty Then
                    dataEntryPermissionType = PermissionType.Read
                    cancelDeletePermissionType = PermissionType.None
                Else
                    dataEntryPermissionType = PermissionType.Edit
                    cancelDeletePermissionType = PermissionType.Edit
                End If
                App.MainForm.SetNonActiveWindows(dataEntryPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = dataEntryPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = dataEntryPermissionType
                SetScreenTabModalPermissionType("TeamLeaveAllowance", dataEntryPermissionType)

                screenFields.DeleteButton.ControlPermissions.ModalPermissionType = cancelDeletePermissionType

                ' The dropdown button is reached through the Fields type rather than the
                ' screenFields instance, the same way RowDoubleClick reads it.
                Fields.TeamLeaveAllowanceGrid_Columns.GridDropdownButton.ControlPermissions.ModalPermissionType = dataEntryPermissionType

            End If

            If isDirty AndAlso saveValid Then
                screenFields.TeamLeaveAllowanceSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
            Else
                screenFields.TeamLeaveAllowanceSaveButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If
            If isDirty OrElse Not screenFields.DBUserID.HasValue Then
                screenFields.TeamLeaveAllowanceCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
            Else
                screenFields.TeamLeaveAllowanceCancelButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            screenFields.TeamLeaveAllowanceGrid.ApplyPermissionType()

            ' Note to 1st Year Devs -
            ' Under the modal model, the grid will not respond to modal permissions through ApplyPermissionType.
            ' IsModal only works when it comes through as a dependency/child control. If you have control state modified by PermissionType.Edit,
            ' you'll need to set restrictions via if block logic and actively set control properties.

        End Sub

        ''' <summary>
        ''' Sets a modal permission on every tab except the named one, so the tab being edited stays
        ''' usable. Example: ("Main", Read) sets the team-role and leave-allowance tabs to Read and
        ''' leaves MainTab untouched. The name must match one of the literal strings the three
        ''' refresh methods pass.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)
            With _cfg.Fields
                If excludeScreenTab <> "Main" Then .MainTab.ControlPermissions.ModalPermissionType = permissionType
                If excludeScreenTab <> "DBUserTeamRole" Then .DBUserTeamRoleTab.ControlPermissions.ModalPermissionType = permissionType
                If excludeScreenTab <> "TeamLeaveAllowance" Then .TeamLeaveAllowanceTab.ControlPermissions.ModalPermissionType = permissionType
            End With
        End Sub

        ''' <summary>
        ''' Checks the required Main-tab fields and returns False at the first one that is empty:
        ''' text boxes whose Value is Nothing, or combos and the start date that have no value.
        ''' Fields not tested here cannot make this method fail.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields

                If .DisplayNameTextBox.Value Is Nothing Then Return False
                If .EmailAddressTextBox.Value Is Nothing Then Return False
                If Not .JobTitleIDComboBox.SelectedValue.HasValue Then Return False
                If Not .LeaveApproverUIDComboBox.SelectedValue.HasValue Then Return False
                If Not .LocationIDComboBox.SelectedValue.HasValue Then Return False
                If Not .StartDateDatePicker.Value.HasValue Then Return False
                If Not .UserGroupIDComboBox.SelectedValue.HasValue Then Return False
                If .UserInitialsTextBox.Value Is Nothing Then Return False
                If .UserNameTextBox.Value Is Nothing Then Return False
                If Not .UserRoleIDComboBox.SelectedValue.HasValue Then Return False
                If Not .WorkPatternIDComboBox.SelectedValue.HasValue Then Return False

                Return True

            End With
        End Function

        Public Function DBUserTeamRoleGrid_IsValid() As Boolean
            With _cfg.Fields

                ' A grid with no permission or no data always passes, so a hidden or
                ' not-yet-loaded tab never blocks saving.
                If .DBUserTeamRoleGrid.ControlPermissions.CurrentPermissionType = PermissionType.None OrElse .DBUserTeamRoleGrid.Data Is Nothing Then Return True

                ' Scans the COLUMN_ISVALID flags stored by DBUserTeamRoleGrid_GridChanged. Any row
                ' flagged False makes the grid invalid without running row validation again.
                Dim hasInvalidRows As Boolean = (From row As DataRow In .DBUserTeamRoleGrid.Data
                                                 Where Not row.Field(Of Boolean?)(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ISVALID.ColumnName)).Any()

                'Check the current working row as well - the grid is only refreshed on forcing a grid cell commit using .EndCurrentEdit() which is not ideal.
                'It also refreshes all cells & validates every error, which causes the error text to display the "required" text even when we haven't touched the grid
                'This nets the best of both worlds, shows errors but IsValid only evaluates as false if changes have been made and errors exist
                Dim currentRow As GridRow = .DBUserTeamRoleGrid.CurrentRow(True)

                ' The row being edited is checked live only when all stored flags pass and the
                ' grid is dirty. Example: all saved rows are flagged valid and the user has typed
                ' a new row without a team role; IsDirty is True, the live check fails, and Save
                ' stays disabled.
                If Not hasInvalidRows AndAlso .DBUserTeamRoleGrid.IsDirty AndAlso currentRow IsNot Nothing Then
                    Return DBUserTeamRoleGrid_RowIsValid(currentRow)
                End If

                Return Not hasInvalidRows

            End With
        End Function

        Public Function DBUserTeamRoleGrid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields

                ' Checks one row through its ValidationValue cells. A Nothing row fails, and a row
                ' flagged deleted passes whatever it contains.
                If row Is Nothing Then Return False
                If CBool(row.ValidationValue(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ISDELETED)) Then Return True
                If row.ValidationValue(Fields.DBUserTeamRoleGrid_Columns.TaxAuthorityID) Is Nothing Then Return False
                If row.ValidationValue(Fields.DBUserTeamRoleGrid_Columns.TeamRoleID) Is Nothing Then Return False
                If row.ValidationValue(Fields.DBUserTeamRoleGrid_Columns.MaxProjectComplexityID) Is Nothing Then Return False
                ' Example: 50 passes and -5 fails. Under late binding a Nothing value compares as
                ' 0, so an empty workload is not rejected here.
                If row.ValidationValue(Fields.DBUserTeamRoleGrid_Columns.TargetWorkloadPercent) < 0 Then Return False

                Return True

            End With
        End Function

        ''' <summary>
        ''' Runs the same two-stage check on the leave-allowance grid: stored flags first, then a
        ''' live check of the current row only when the grid is dirty and every flag passes.
        ''' </summary>
        Public Function TeamLeaveAllowanceGrid_IsValid() As Boolean
            With _cfg.Fields

                If .TeamLeaveAllowanceGrid.ControlPermissions.CurrentPermissionType = PermissionType.None OrElse .TeamLeaveAllowanceGrid.Data Is Nothing Then Return True

                Dim hasInvalidRows As Boolean = (From row As DataRow In .TeamLeaveAllowanceGrid.Data
                                                 Where Not row.Field(Of Boolean?)(Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_ISVALID.ColumnName)).Any()

                'Check the current working row as well - the grid is only refreshed on forcing a grid cell commit using .EndCurrentEdit() which is not ideal.
                'It also refreshes all cells & validates every error, which causes the error text to display the "required" text even when we haven't touched the grid
                'This nets the best of both worlds, shows errors but IsValid only evaluates as false if changes have been made and errors exist
                Dim currentRow As GridRow = .TeamLeaveAllowanceGrid.CurrentRow(True)

                If Not hasInvalidRows AndAlso .TeamLeaveAllowanceGrid.IsDirty AndAlso currentRow IsNot Nothing Then
                    Return TeamLeaveAllowanceGrid_RowIsValid(currentRow)
                End If

                Return Not hasInvalidRows

            End With
        End Function

        Public Function TeamLeaveAllowanceGrid_RowIsValid(row As GridRow) As Boolean
            With _cfg.Fields

                ' Both allowances are required and must not be negative. Example: leave 25 with
                ' sick 0 is valid, while sick -1 is invalid. There is no deleted-row shortcut,
                ' since no delete button is handled for this grid.
                If row Is Nothing Then Return False
                If row.ValidationValue(Fields.TeamLeaveAllowanceGrid_Columns.LeaveAllowance) Is Nothing Then Return False
                If row.ValidationValue(Fields.TeamLeaveAllowanceGrid_Columns.SickLeaveAllowance) Is Nothing Then Return False
                If row.ValidationValue(Fields.TeamLeaveAllowanceGrid_Columns.LeaveAllowance) < 0 Then Return False
                If row.ValidationValue(Fields.TeamLeaveAllowanceGrid_Columns.SickLeaveAllowance) < 0 Then Return False

                Return True

            End With
        End Function

        ''' <summary>
        ''' Builds the screen state from the current field values
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function GetState() As State
            With _cfg.Fields

                ' The four values passed are, in order: no DBUserID yet, a DBUserID present, the
                ' leave-approver box unchecked (compared against False through
                ' GeneralHelpers.ExactMatch), and the selected user role's ISCLIENT flag being
                ' True. AndAlso stops SelectedDataRow from being read when no role is selected.
                Return New State(Not .DBUserID.HasValue, .DBUserID.HasValue,
                                 GeneralHelpers.ExactMatch(.IsLeaveApproverCheckBox.IsChecked, False),
                                 .UserRoleIDComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch(.UserRoleIDComboBox.SelectedDataRow.Field(Of Boolean)(DAL.Silos.DBUserRole.Fields.ISCLIENT), True))

            End With

        End Function

        ''' <summary>
        ''' Populates the _currentState field with the result of GetState(), and uses this in order to set up typical state-based control permissions/properties
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RefreshState()
            Try
                With _cfg.Fields

                    _currentState = GetState()

                    ' Every affected permission is reset before the new State is applied, so a
                    ' restriction from an earlier state, such as Read on the user name, does not
                    ' remain once the state no longer calls for it.
                    .MainTab.ControlPermissions.ResetState()
                    .DBUserTeamRoleTab.ControlPermissions.ResetState()
                    .TeamLeaveAllowanceTab.ControlPermissions.ResetState()

                    ' The selected grid tab is reset again, and only that tab's Save button is
                    ' reset as well.
                    If .Tabs.SelectedTab = .DBUserTeamRoleTab.Name Then
                        .DBUserTeamRoleTab.ControlPermissions.ResetState()
                    End If
                    If .Tabs.SelectedTab = .DBUserTeamRoleTab.Name Then
                        .DBUserTeamRoleSaveButton.ControlPermissions.ResetState()
                    End If
                    If .Tabs.SelectedTab = .TeamLeaveAllowanceTab.Name Then
                        .TeamLeaveAllowanceTab.ControlPermissions.ResetState()
                    End If
                    If .Tabs.SelectedTab = .TeamLeaveAllowanceTab.Name Then
                        .TeamLeaveAllowanceSaveButton.ControlPermissions.ResetState()
                    End If

                    .AlternativeLeaveApproverUIDComboBox.ControlPermissions.ResetState()
                    .UserNameTextBox.ControlPermissions.ResetState()
                    .UserRoleIDComboBox.ControlPermissions.ResetState()
                    .DeleteButton.ControlPermissions.ResetState()

                    ' Each state flag adds one restriction: not a leave approver makes the
                    ' alternative approver Read, a saved user makes the user name Read, and a
                    ' client role makes the user role Read.
                    If _currentState.IsNotLeaveApprover Then
                        .AlternativeLeaveApproverUIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                    End If

                    If _currentState.Edit Then
                        .UserNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Read
                    End If

                    If _currentState.UserRoleID_IsClient Then
                        .UserRoleIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
                    End If

                    ' An unsaved user cannot open either grid tab. Both are set to None, and if
                    ' one is showing, the tab control moves to its default tab. The Save-button
                    ' check that follows only takes effect if the selection did not move.
                    If _currentState.Add Then

                        .DBUserTeamRoleTab.ControlPermissions.StatePermissionType = PermissionType.None
                        If .Tabs.SelectedTab = .DBUserTeamRoleTab.Name Then
                            .Tabs.SelectDefaultTab(False)
                        End If

                        If .Tabs.SelectedTab = .DBUserTeamRoleTab.Name Then
                            .DBUserTeamRoleSaveButton.ControlPermissions.StatePermissionType = PermissionType.None
                        End If

                    End If

                    If _currentState.Add Then

                        .TeamLeaveAllowanceTab.ControlPermissions.StatePermissionType = PermissionType.None
                        If .Tabs.SelectedTab = .TeamLeaveAllowanceTab.Name Then
                            .Tabs.SelectDefaultTab(False)
                        End If

                        If .Tabs.SelectedTab = .TeamLeaveAllowanceTab.Name Then
                            .TeamLeaveAllowanceSaveButton.ControlPermissions.StatePermissionType = PermissionType.None
                        End If

                    End If

                    ' Delete stays hidden until the user has been saved and has a DBUserID.
                    If _currentState.Add Then
                        .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.None
                    End If

                    ' Restrictions only take effect once applied, so these apply calls match the
                    ' resets above and again touch only the selected grid tab's Save button.
                    .AlternativeLeaveApproverUIDComboBox.ControlPermissions.ApplyPermissionType()
                    .UserNameTextBox.ControlPermissions.ApplyPermissionType()
                    .UserRoleIDComboBox.ControlPermissions.ApplyPermissionType()
                    .DeleteButton.ControlPermissions.ApplyPermissionType()

                    .MainTab.ControlPermissions.ApplyPermissionType()
                    .DBUserTeamRoleTab.ControlPermissions.ApplyPermissionType()
                    .TeamLeaveAllowanceTab.ControlPermissions.ApplyPermissionType()

                    If .Tabs.SelectedTab = .DBUserTeamRoleTab.Name Then
                        .DBUserTeamRoleTab.ControlPermissions.ApplyPermissionType()
                    End If
                    If .Tabs.SelectedTab = .DBUserTeamRoleTab.Name Then
                        .DBUserTeamRoleSaveButton.ControlPermissions.ApplyPermissionType()
                    End If

                    If .Tabs.SelectedTab = .TeamLeaveAllowanceTab.Name Then
                        .TeamLeaveAllowanceTab.ControlPermissions.ApplyPermissionType()
                    End If
                    If .Tabs.SelectedTab = .TeamLeaveAllowanceTab.Name Then
                        .TeamLeaveAllowanceSaveButton.ControlPermissions.ApplyPermissionType()
                    End If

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
        ''' Saves the Main tab. After a successful save, PostSave runs before Refresh, so it still
        ''' sees the values that were just saved. A failed save skips both.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            Dim sameIDForAllRows As Boolean = True
            Dim someRowsSaved As Boolean = False

            With _cfg

                ' Checking CurrentPermissionType here also guards the Alt+S path in KeyDown and
                ' any direct call, not only a real button click.
                If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit AndAlso .DataBinder.Main_PreSave() Then
                    Dim mainSave As Boolean = .DataBinder.Main_Save()

                    If mainSave Then someRowsSaved = True

                    If someRowsSaved Then .BusinessLogic.PostSave()

                    If mainSave And sameIDForAllRows Then .Refresh()
                End If

            End With

        End Sub

        ''' <summary>
        ''' Saves the team-role grid through the DataBinder. A full success reloads the whole
        ''' screen. Otherwise only the grid is reloaded, and if rows failed the stored message is
        ''' shown. Example: if two rows fail, SaveErrorMessage begins "2 record(s) could not be
        ''' saved" and appears in a message box after the reload.
        ''' </summary>
        Public Sub DBUserTeamRoleSaveButton_Click(sender As Object, e As EventArgs)

            Dim sameIDForAllRows As Boolean = True
            Dim entireSaveSuccess As Boolean = True

            With _cfg.Fields
                If .DBUserTeamRoleSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then

                    If sameIDForAllRows Then

                        If entireSaveSuccess Then entireSaveSuccess = _cfg.DataBinder.DBUserTeamRoleGrid_Save()
                        If .DBUserTeamRoleGrid.IsPartialSuccess Then
                        End If

                        ' The message is set or cleared on every save, so text from an earlier
                        ' attempt is never shown again.
                        If .DBUserTeamRoleGrid.HasError Then
                            .DBUserTeamRoleGrid.SaveErrorMessage = $"{.DBUserTeamRoleGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                        Else
                            .DBUserTeamRoleGrid.SaveErrorMessage = Nothing
                        End If

                    End If

                    If sameIDForAllRows And entireSaveSuccess Then
                        _cfg.Refresh()
                    ElseIf sameIDForAllRows Then
                        _cfg.DataBinder.Refresh_DBUserTeamRoleGrid()
                        If .DBUserTeamRoleGrid.HasError Then MessageBoxHelper.ShowOK(.DBUserTeamRoleGrid.SaveErrorMessage, False)
                    End If

                End If
            End With

        End Sub

        ''' <summary>
        ''' Saves the leave-allowance grid with the same flow as the team-role save: a full refresh
        ''' on complete success, otherwise a grid reload followed by the stored error message when
        ''' any rows failed.
        ''' </summary>
        Public Sub TeamLeaveAllowanceSaveButton_Click(sender As Object, e As EventArgs)

            Dim sameIDForAllRows As Boolean = True
            Dim entireSaveSuccess As Boolean = True

            With _cfg.Fields
                If .TeamLeaveAllowanceSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then

                    If sameIDForAllRows Then

                        If entireSaveSuccess Then entireSaveSuccess = _cfg.DataBinder.TeamLeaveAllowanceGrid_Save()
                        If .TeamLeaveAllowanceGrid.IsPartialSuccess Then
                        End If

                        ' The message is rebuilt from ErrorCount on every save and cleared when
                        ' there are no errors.
                        If .TeamLeaveAllowanceGrid.HasError Then
                            .TeamLeaveAllowanceGrid.SaveErrorMessage = $"{.TeamLeaveAllowanceGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                        Else
                            .TeamLeaveAllowanceGrid.SaveErrorMessage = Nothing
                        End If

                    End If

                    If sameIDForAllRows And entireSaveSuccess Then
                        _cfg.Refresh()
                    ElseIf sameIDForAllRows Then
                        _cfg.DataBinder.Refresh_TeamLeaveAllowanceGrid()
                        If .TeamLeaveAllowanceGrid.HasError Then MessageBoxHelper.ShowOK(.TeamLeaveAllowanceGrid.SaveErrorMessage, False)
                    End If

                End If
            End With

        End Sub

        ''' <summary>
        ''' Cancel depends on whether the user exists yet. For a saved user, both grids' counts are
        ''' reset and the whole screen is reloaded.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                If Not .DBUserID.HasValue Then
                    ' The binder is marked clean before the permission refresh, so the refresh
                    ' sees a dirty-to-clean change and releases the modal lock on the main form,
                    ' menus and tabs before the screen closes. Reversing the two steps would make
                    ' the refresh see a still-dirty binder and skip that release.
                    _cfg.DataBinder.IsDirty = False
                    Main_RefreshControlPermissions(UserInteractionType.Cancel)
                    MainForm.CloseScreen(_cfg)
                Else

                    .DBUserTeamRoleGrid.ResetCounts()
                    .TeamLeaveAllowanceGrid.ResetCounts()
                    _cfg.Refresh()
                End If

            End With
        End Sub

        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                ' Nothing is deleted unless the user answers Yes. Only a successful delete closes
                ' the screen, so after a failure the user stays on the record.
                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                    If _cfg.DataBinder.Delete() Then
                        MainForm.CloseScreen(_cfg)
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' When focus leaves the grid while it is invalid, a new, incomplete current row is removed
        ''' so it cannot block Save. Invalid existing rows are left for the user to correct, and
        ''' only the current row is considered.
        ''' </summary>
        Friend Sub DBUserTeamRoleGrid_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields

                'If not fully populated then delete row here.
                If Not DBUserTeamRoleGrid_IsValid() Then

                    If .DBUserTeamRoleGrid.CurrentRow(False) IsNot Nothing AndAlso .DBUserTeamRoleGrid.CurrentRow(False).IsNewRow Then

                        .DBUserTeamRoleGrid.DeleteCurrentRow()
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Applies the same cleanup to the leave-allowance grid: an invalid grid loses its current
        ''' row only if that row is new.
        ''' </summary>
        Friend Sub TeamLeaveAllowanceGrid_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields

                'If not fully populated then delete row here.
                If Not TeamLeaveAllowanceGrid_IsValid() Then

                    If .TeamLeaveAllowanceGrid.CurrentRow(False) IsNot Nothing AndAlso .TeamLeaveAllowanceGrid.CurrentRow(False).IsNewRow Then

                        .TeamLeaveAllowanceGrid.DeleteCurrentRow()
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Sets the team-role tab caption and adds the count from the cached screen data once the
        ''' user exists. Example: a count of 3 gives "Team Roles (3)", while a Nothing count joins
        ''' as empty text and gives "Team Roles ()". A new user gets the plain caption.
        ''' </summary>
        Friend Sub ApplyTabCount()
            With _cfg.Fields
                Dim id As Integer? = .DBUserID

                If id.HasValue Then
                    .Tabs.SetCaption("DBUserTeamRole", "Team Roles (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.DBUser_Internal.Fields.USERTEAMROLECOUNT, True) & ")")
                Else
                    .Tabs.SetCaption("DBUserTeamRole", "Team Roles")
                End If
            End With
        End Sub

        ''' <summary>
        ''' Runs after a successful Main save. It returns True at once when PrevDBUserID has a
        ''' value. Otherwise it runs the team-leave-allowance refresh procedure. On failure it
        ''' returns False after showing the user message; on success it confirms the addition and
        ''' explains the emailed temporary password.
        ''' </summary>
        Friend Function PostSave() As Boolean

            With _cfg.Fields

                Dim id As Integer? = .PrevDBUserID

                If id.HasValue Then
                    Return True
                End If

                Dim success As Boolean = True
                Dim result As Common.DAL.Framework.ProcResult

                result = RENNONOR.DataLayer.TeamLeaveAllowance_Refresh.Execute(Nothing)

                If Not result.Success Then
                    success = False
                    ' Validation failures are only shown to the user; any other failure is logged
                    ' as well as shown.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If

                If success Then
                    MessageBoxHelper.ShowOK($"The User {.DisplayNameTextBox.Value} has been added.{vbNewLine}{vbNewLine}They will receive an email containing their username and a temporary password. They will be required to change their password on first login.", False)
                End If

                Return success

            End With

        End Function

    End Class

End Namespace
