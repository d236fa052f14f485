' Loads one user record and its lookup lists into the Details controls, fills two child grids, and
' writes changes back through the data layer. RefreshControls runs first: on the first pass it
' clears every control and takes the user ID from the spawn parameters, then loads the record and
' binds each combo to its list. The two grid refresh methods read the same user ID and stay
' disabled while it is empty. The grid save methods copy failed rows into the grid's ErrorData,
' and the next grid refresh merges them back into the fresh rows. All methods share state through
' the configuration's Fields, SCREENDATA and the per-grid data caches.
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Silos.DBUser_Internal.Fields
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DBUser.Details
''' <summary>
''' Binds one DBUser record to the Details screen. It loads the record and its lookup lists into the
''' controls, fills the team role and leave allowance grids, and saves or deletes through
''' RENNONOR.DataLayer. IsDirty is reset after every load and every successful save.
''' </summary>
Public Class DataBinder

    ''' <summary>
    ''' Holds the screen's controls (Fields), the initialised flag, the spawn parameters and the
    ''' abort state; every method reads and writes screen state through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared at the end of a completed RefreshControls and after a successful Main_Save; nothing
    ''' in this class sets it to True, so that happens elsewhere.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    ''' <summary>
    ''' Only stores the configuration; no data is read until RefreshControls is called.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    ''' <summary>
    ''' With a user ID, fetches the record and throws ScreenDataException if the fetch fails or does
    ''' not return exactly one row. Without an ID the cached record is set to Nothing, so every
    ''' later read of CacheItem in RefreshControls is guarded by DBUserID.HasValue.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .DBUserID.HasValue Then
                Dim userItem = RENNONOR.DataLayer.DBUser_Internal.Get(.DBUserID)
                If Not userItem.Success Then Throw New ScreenDataException(userItem)
                If Not (userItem.IsSingleRow) Then Throw New ScreenDataException(userItem, True)
                SCREENDATA.CacheItem = userItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Event suppression stays on for the whole binding so that setting values does not fire change
    ''' handlers. The Catch turns it back off and rethrows, so the caller handles any error.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields
            WFSV.IsSuppressEvents = True
            Try

            ' Runs only on the first pass. Later refreshes keep the current DBUserID, so after
            ' Main_Save stores a new user's ID, a refresh reloads that user instead of the spawn
            ' parameter's one.
            If Not (_cfg.IsInitialised) Then
                .DBUserID = Nothing
                .PrevDBUserID = Nothing
                .AlternativeLeaveApproverUIDComboBox.SelectedValue = Nothing
                .AssignedProjectCountTextBox.Value = Nothing
                .CAFNoTextBox.Value = Nothing
                .CCHReportNameTextBox.Value = Nothing
                .CoachUIDComboBox.SelectedValue = Nothing
                .CPANoTextBox.Value = Nothing
                .DisplayNameTextBox.Value = Nothing
                .EmailAddressTextBox.Value = Nothing
                .EndDateDatePicker.Value = Nothing
                .HasTwoFactorCheckBox.IsChecked = False
                .IsActiveCheckBox.IsChecked = False
                .IsLeaveApproverCheckBox.IsChecked = False
                .IsWorkingTodayOrTomorrowCheckBox.IsChecked = False
                .JobTitleIDComboBox.SelectedValue = Nothing
                .LeaveApproverUIDComboBox.SelectedValue = Nothing
                .LocationIDComboBox.SelectedValue = Nothing
                .NextWorkingDateTextBox.Value = Nothing
                .PhoneNoTextBox.Value = Nothing
                .PTINNoTextBox.Value = Nothing
                .StartDateDatePicker.Value = Nothing
                .UserGroupIDComboBox.SelectedValue = Nothing
                .UserInitialsTextBox.Value = Nothing
                .UserNameTextBox.Value = Nothing
                .UserRoleIDComboBox.SelectedValue = Nothing
                .WorkingHoursTextBox.Value = Nothing
                .WorkPatternIDComboBox.SelectedValue = Nothing

                ' A spawn parameter with no value leaves DBUserID empty, which puts every step
                ' below into new-user mode.
                .DBUserID = _cfg.SpawnParameters.DBUserID

            End If

            ' LoadScreenData throws on a failed or non-single-row fetch. The abort check after it
            ' returns early with events re-enabled, and IsDirty is left as it was.
            LoadScreenData()
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            If .DBUserID.HasValue Then
                ' PrevDBUserID is taken from the loaded record itself rather than copied from
                ' DBUserID.
                .PrevDBUserID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DBUSERID, True)
            End If

            ' The last argument is True only when there is no user ID. The job title and location
            ' lists get the same flag, while the user group, role and work pattern lists do not.
            ' Three separate user lists are fetched, one for each of the approver, alternative
            ' approver and coach combos.
            SCREENDATA.AlternativeLeaveApproverUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, Not (.DBUserID.HasValue))
            If Not (SCREENDATA.AlternativeLeaveApproverUIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(SCREENDATA.AlternativeLeaveApproverUIDComboBox_CACHEITEM)
            ' Binds the list with the user ID as the value and the display name as the text. The
            ' selection is set afterwards, so it is matched against the bound list.
            .AlternativeLeaveApproverUIDComboBox.Initialize(
                SCREENDATA.AlternativeLeaveApproverUIDComboBox_CACHEITEM.Data,
                DBUser_SimpleList.Fields.DBUSERID,
                DBUser_SimpleList.Fields.DISPLAYNAME)
            ' For a new user no selection is made here, so the combo keeps whatever state
            ' Initialize leaves.
            If .DBUserID.HasValue Then
                .AlternativeLeaveApproverUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ALTERNATIVELEAVEAPPROVERUID, True)
            End If

            If .DBUserID.HasValue Then
                .AssignedProjectCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(ASSIGNEDPROJECTCOUNT, True)
            End If

            If .DBUserID.HasValue Then
                .CAFNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(CAFNO, True)
            End If

            If .DBUserID.HasValue Then
                .CCHReportNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(CCHREPORTNAME, True)
            End If

            SCREENDATA.CoachUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, Not (.DBUserID.HasValue))
            If Not (SCREENDATA.CoachUIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(SCREENDATA.CoachUIDComboBox_CACHEITEM)
            .CoachUIDComboBox.Initialize(
                SCREENDATA.CoachUIDComboBox_CACHEITEM.Data,
                DBUser_SimpleList.Fields.DBUSERID,
                DBUser_SimpleList.Fields.DISPLAYNAME)
            If .DBUserID.HasValue Then
                .CoachUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(COACHUID, True)
            End If

            If .DBUserID.HasValue Then
                .CPANoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(CPANO, True)
            End If

            If .DBUserID.HasValue Then
                .DisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DISPLAYNAME, True)
            End If

            If .DBUserID.HasValue Then
                .EmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(EMAILADDRESS, True)
            End If

            If .DBUserID.HasValue Then
                .EndDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(ENDDATE, True)
            End If

            ' The checkbox defaults below apply only to a new user on the first pass. On later
            ' passes for a new user the checkboxes and text boxes keep what the user entered,
            ' because nothing below writes to them.
            If .DBUserID.HasValue Then
                .HasTwoFactorCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(HASTWOFACTOR, True)
            End If
            If Not (.DBUserID.HasValue) AndAlso Not (_cfg.IsInitialised) Then .HasTwoFactorCheckBox.IsChecked = False

            If .DBUserID.HasValue Then
                .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(ISACTIVE, True)
            End If
            ' A new user starts active, while the other three checkboxes start unchecked.
            If Not (.DBUserID.HasValue) AndAlso Not (_cfg.IsInitialised) Then .IsActiveCheckBox.IsChecked = True

            If .DBUserID.HasValue Then
                .IsLeaveApproverCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(ISLEAVEAPPROVER, True)
            End If
            If Not (.DBUserID.HasValue) AndAlso Not (_cfg.IsInitialised) Then .IsLeaveApproverCheckBox.IsChecked = False

            If .DBUserID.HasValue Then
                .IsWorkingTodayOrTomorrowCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(ISWORKINGTODAYORTOMORROW, True)
            End If
            If Not (.DBUserID.HasValue) AndAlso Not (_cfg.IsInitialised) Then .IsWorkingTodayOrTomorrowCheckBox.IsChecked = False

            ' The job title list gets the same new-user flag as the user lists.
            SCREENDATA.JobTitleIDComboBox_CACHEITEM = RENNONOR.DataLayer.JobTitle.Get(Not (.DBUserID.HasValue))
            If Not (SCREENDATA.JobTitleIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(SCREENDATA.JobTitleIDComboBox_CACHEITEM)
            .JobTitleIDComboBox.Initialize(
                SCREENDATA.JobTitleIDComboBox_CACHEITEM.Data,
                TELRAREL.Common.DAL.Silos.JobTitle.Fields.JOBTITLEID,
                TELRAREL.Common.DAL.Silos.JobTitle.Fields.JOBTITLENAME)
            If .DBUserID.HasValue Then
                .JobTitleIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(JOBTITLEID, True)
            End If

            SCREENDATA.LeaveApproverUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, Not (.DBUserID.HasValue))
            If Not (SCREENDATA.LeaveApproverUIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(SCREENDATA.LeaveApproverUIDComboBox_CACHEITEM)
            .LeaveApproverUIDComboBox.Initialize(
                SCREENDATA.LeaveApproverUIDComboBox_CACHEITEM.Data,
                DBUser_SimpleList.Fields.DBUSERID,
                DBUser_SimpleList.Fields.DISPLAYNAME)
            If .DBUserID.HasValue Then
                .LeaveApproverUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(LEAVEAPPROVERUID, True)
            End If

            SCREENDATA.LocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location.Get(Not (.DBUserID.HasValue))
            If Not (SCREENDATA.LocationIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(SCREENDATA.LocationIDComboBox_CACHEITEM)
            .LocationIDComboBox.Initialize(
                SCREENDATA.LocationIDComboBox_CACHEITEM.Data,
                TELRAREL.Common.DAL.Silos.Location.Fields.LOCATIONID,
                TELRAREL.Common.DAL.Silos.Location.Fields.LOCATIONNAME)
            If .DBUserID.HasValue Then
                .LocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(LOCATIONID, True)
            End If

            If .DBUserID.HasValue Then
                .NextWorkingDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(NEXTWORKINGDATE, True)
            End If

            If .DBUserID.HasValue Then
                .PhoneNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(PHONENO, True)
            End If

            If .DBUserID.HasValue Then
                .PTINNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(PTINNO, True)
            End If

            If .DBUserID.HasValue Then
                .StartDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(STARTDATE, True)
            End If

            ' The user group list has no flag, so new and existing users see the same list.
            SCREENDATA.UserGroupIDComboBox_CACHEITEM = RENNONOR.DataLayer.UserGroup.Get
            If Not (SCREENDATA.UserGroupIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(SCREENDATA.UserGroupIDComboBox_CACHEITEM)
            .UserGroupIDComboBox.Initialize(
                SCREENDATA.UserGroupIDComboBox_CACHEITEM.Data,
                UserGroup.Fields.USERGROUPID,
                UserGroup.Fields.USERGROUPNAME)
            If .DBUserID.HasValue Then
                .UserGroupIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(USERGROUPID, True)
            End If

            If .DBUserID.HasValue Then
                .UserInitialsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(USERINITIALS, True)
            End If

            If .DBUserID.HasValue Then
                .UserNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(USERNAME, True)
            End If

            ' The role list is always requested with True, whatever the user ID.
            SCREENDATA.UserRoleIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUserRole.Get(True)
            If Not (SCREENDATA.UserRoleIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(SCREENDATA.UserRoleIDComboBox_CACHEITEM)
            .UserRoleIDComboBox.Initialize(
                SCREENDATA.UserRoleIDComboBox_CACHEITEM.Data,
                TELRAREL.Common.DAL.Silos.DBUserRole.Fields.USERROLEID,
                TELRAREL.Common.DAL.Silos.DBUserRole.Fields.USERROLENAME)
            If .DBUserID.HasValue Then
                .UserRoleIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(USERROLEID, True)
            End If

            If .DBUserID.HasValue Then
                .WorkingHoursTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(WORKINGHOURS, True)
            End If
            ' New users start at 8 standard working hours. Main_PreSave later checks this value
            ' against the text box's MinValue.
            If Not (.DBUserID.HasValue) AndAlso Not (_cfg.IsInitialised) Then .WorkingHoursTextBox.Value = 8

            ' The dependency permission is enabled before the combo is bound and selected.
            .WorkPatternIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            SCREENDATA.WorkPatternIDComboBox_CACHEITEM = RENNONOR.DataLayer.WorkPattern.Get
            If Not (SCREENDATA.WorkPatternIDComboBox_CACHEITEM.Success) Then Throw New ScreenDataException(SCREENDATA.WorkPatternIDComboBox_CACHEITEM)
            .WorkPatternIDComboBox.Initialize(
                SCREENDATA.WorkPatternIDComboBox_CACHEITEM.Data,
                WorkPattern.Fields.WORKPATTERNID,
                WorkPattern.Fields.WORKPATTERNNAME)
            If .DBUserID.HasValue Then
                .WorkPatternIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(WORKPATTERNID, True)
            End If
            ' For a new user with a location selected, the work pattern is replaced by that
            ' location's default pattern on every refresh. On the first pass the location was just
            ' cleared, so this normally takes effect only on a later refresh.
            If Not (.DBUserID.HasValue) AndAlso .LocationIDComboBox.SelectedValue.HasValue Then
                .WorkPatternIDComboBox.SelectedValue = RENNONOR.DataLayer.Location.Get(False, .LocationIDComboBox.SelectedValue).GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Location.Fields.DEFAULTWORKPATTERNID, True)
            End If

            ' Events are re-enabled and IsDirty reset only when every step succeeds. The Catch
            ' path leaves IsDirty untouched.
            WFSV.IsSuppressEvents = False
            IsDirty = False
            Catch
                WFSV.IsSuppressEvents = False
                Throw
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Copies the current values of the two date pickers into their InitialValue, and no other
    ''' control. It reflects the loaded record only if it is called after RefreshControls.
    ''' </summary>
    Public Sub SetControlInitialValues()
        With _cfg.Fields
            .EndDateDatePicker.InitialValue = .EndDateDatePicker.Value
            .StartDateDatePicker.InitialValue = .StartDateDatePicker.Value
        End With
    End Sub

    ''' <summary>
    ''' Lookup lists for the grid's combo columns are loaded before anything else. For a new user
    ''' the grid is shown read-only and disabled and the method returns. Any exception is turned
    ''' into an abort-and-close on the configuration, and the Finally reports a critical error
    ''' whenever the abort flag is set, including a flag set before this call.
    ''' </summary>
    Public Sub Refresh_DBUserTeamRoleGrid()
        Try
            With _cfg.Fields
                RefreshGridCombos_DBUserTeamRoleGrid()

                If Not (.DBUserID.HasValue) Then
                    .DBUserTeamRoleGrid.DisabledCellColor = ColorConstants.DISABLEDCELLCOLOR_READONLY
                    .DBUserTeamRoleGrid.SetRowStateSource(True)
                    .DBUserTeamRoleGrid.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    .DBUserTeamRoleGrid.ControlPermissions.ApplyPermissionType()
                    Exit Sub
                End If

                RefreshGridCombos_DBUserTeamRoleGrid()

                ' Fetches the team role rows for the current user. A failed fetch throws, and the
                ' Catch below handles it.
                DBUserTeamRoleGrid_DATA.CacheItem = RENNONOR.DataLayer.DBUserTeamRole.Get(.DBUserID)
                If Not (DBUserTeamRoleGrid_DATA.CacheItem.Success) Then Throw New ScreenDataException(DBUserTeamRoleGrid_DATA.CacheItem)

                .DBUserTeamRoleGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                ' Bookkeeping columns are added to the fetched table before binding. The save
                ' methods filter on HasChanged and IsDeleted, and a failed save fills ErrorFlag
                ' and ErrorText. New rows default to valid, unchanged, not deleted and error-free.
                Dim dt = DBUserTeamRoleGrid_DATA.CacheItem.Data
                dt.Columns.Add(New DataColumn(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.DBUserTeamRoleGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                ' ErrorData holds rows that failed during the last DBUserTeamRoleGrid_Save. Each
                ' error row with a key overwrites the matching fresh row, or is listed as
                ' unresolved if no fresh row has that key. A row without a key has never been
                ' stored, so it is added as a new row.
                If Not (.DBUserTeamRoleGrid.ErrorData Is Nothing) Then
                    Dim unresolvedErrors = New List(Of String)
                    For Each errorRow As DataRow In .DBUserTeamRoleGrid.ErrorData.Rows
                        Dim errorRowKey = errorRow.Field(Of Integer?)(Fields.DBUserTeamRoleGrid_Columns.DBUserTeamRoleID.ColumnName)
                        If errorRowKey.HasValue Then
                            ' Matches on DBUserTeamRoleID and uses the first match. For example,
                            ' an error row with key 42 replaces the whole fresh row 42, so the
                            ' user's unsaved values and error text reappear on the grid.
                            Dim rows = dt.Rows.Cast(Of DataRow).Where(Function(row) row.Field(Of Integer?)(Fields.DBUserTeamRoleGrid_Columns.DBUserTeamRoleID.ColumnName) = errorRowKey).Select(Function(row) row)
                            If Not (rows.Any) Then
                                Dim ErrorText = errorRow.Field(Of String)(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Each unresolved entry shows the key column name and value, then
                                ' the error text from its first asterisk onward.
                                unresolvedErrors.Add($"{Fields.DBUserTeamRoleGrid_Columns.DBUserTeamRoleID.ColumnName}: {errorRowKey}{vbCrLf}{ErrorText.Substring(ErrorText.IndexOf("*"c))}{vbCrLf}")
                            Else
                                dt.Rows(dt.Rows.IndexOf(rows(0))).ItemArray = errorRow.ItemArray()
                            End If
                        Else
                            Dim newRow = dt.NewRow
                            newRow.ItemArray = errorRow.ItemArray 'this is a cheeky hack to get the new error row into the datatable as a fully fledged row
                            ' Unsaved new rows are placed at the top of the grid.
                            dt.Rows.InsertAt(newRow, 0)
                        End If
                    Next
                    If unresolvedErrors.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, unresolvedErrors.ToArray)}")
                    End If
                    ' The error button column becomes ReadOnly when at least one error row made it
                    ' onto the grid, and Disabled otherwise. Example: 3 error rows with 1
                    ' unresolved gives 3 > 1, so ReadOnly; 2 error rows with both unresolved gives
                    ' Disabled.
                    If .DBUserTeamRoleGrid.ErrorData.Rows.Count > unresolvedErrors.Count Then
                        Fields.DBUserTeamRoleGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.[ReadOnly]
                    Else
                        Fields.DBUserTeamRoleGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    End If
                    ' While error rows are shown, inserting is blocked and the grid is marked
                    ' dirty, so the next save tries the retained rows again.
                    .DBUserTeamRoleGrid.IsInsertable = False
                    .DBUserTeamRoleGrid.IsDirty = True
                Else
                    ' With no pending errors, the grid allows inserts and starts clean.
                    Fields.DBUserTeamRoleGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    .DBUserTeamRoleGrid.IsInsertable = True
                    .DBUserTeamRoleGrid.IsDirty = False
                End If
                ' Clearing ErrorData keeps the same failures from being merged a second time on
                ' the next refresh.
                .DBUserTeamRoleGrid.ErrorData = Nothing
                .DBUserTeamRoleGrid.RefreshGrid(dt, Nothing)
                .DBUserTeamRoleGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                .DBUserTeamRoleGrid.ControlPermissions.ApplyPermissionType()
            End With

        Catch eScreenDataException As ScreenDataException
            ' A ScreenDataException passes its message, parameter text and user message to the
            ' abort; any other exception passes only the exception itself.
            _cfg.SetAbortAndClose(eScreenDataException, eScreenDataException.Message, eScreenDataException.ParameterText, eScreenDataException.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBUser\DBUser.Details\DataBinder.vb", "Refresh_DBUserTeamRoleGrid")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBUser\DBUser.Details\DataBinder.vb", "Refresh_DBUserTeamRoleGrid")
        Finally
            If (_cfg.IsAbortAndClose) Then
                ' The check is on the configuration's flag, so it also fires if an abort was
                ' already pending before this method ran.
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as the team role grid, except that no combo lists are loaded, rows
    ''' are matched on LeaveYear, and the insertable setting is never changed here.
    ''' </summary>
    Public Sub Refresh_TeamLeaveAllowanceGrid()
        Try
            With _cfg.Fields
                If Not (.DBUserID.HasValue) Then
                    .TeamLeaveAllowanceGrid.DisabledCellColor = ColorConstants.DISABLEDCELLCOLOR_READONLY
                    .TeamLeaveAllowanceGrid.SetRowStateSource(True)
                    .TeamLeaveAllowanceGrid.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    .TeamLeaveAllowanceGrid.ControlPermissions.ApplyPermissionType()
                    Exit Sub
                End If

                TeamLeaveAllowanceGrid_DATA.CacheItem = RENNONOR.DataLayer.TeamLeaveAllowance.Get(.DBUserID)
                If Not (TeamLeaveAllowanceGrid_DATA.CacheItem.Success) Then Throw New ScreenDataException(TeamLeaveAllowanceGrid_DATA.CacheItem)

                .TeamLeaveAllowanceGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                Dim dt = TeamLeaveAllowanceGrid_DATA.CacheItem.Data
                dt.Columns.Add(New DataColumn(Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                If Not (.TeamLeaveAllowanceGrid.ErrorData Is Nothing) Then
                    Dim unresolvedErrors = New List(Of String)
                    For Each errorRow As DataRow In .TeamLeaveAllowanceGrid.ErrorData.Rows
                        ' Error rows are matched to fresh rows by their LeaveYear value rather
                        ' than by a row ID, so two rows with the same year match the first one
                        ' found.
                        Dim errorRowKey = errorRow.Field(Of Integer?)(Fields.TeamLeaveAllowanceGrid_Columns.LeaveYear.ColumnName)
                        If errorRowKey.HasValue Then
                            Dim rows = dt.Rows.Cast(Of DataRow).Where(Function(row) row.Field(Of Integer?)(Fields.TeamLeaveAllowanceGrid_Columns.LeaveYear.ColumnName) = errorRowKey).Select(Function(row) row)
                            If Not (rows.Any) Then
                                Dim ErrorText = errorRow.Field(Of String)(Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                unresolvedErrors.Add($"{Fields.TeamLeaveAllowanceGrid_Columns.LeaveYear.ColumnName}: {errorRowKey}{vbCrLf}{ErrorText.Substring(ErrorText.IndexOf("*"c))}{vbCrLf}")
                            Else
                                dt.Rows(dt.Rows.IndexOf(rows(0))).ItemArray = errorRow.ItemArray()
                            End If
                        Else
                            Dim newRow = dt.NewRow
                            newRow.ItemArray = errorRow.ItemArray 'this is a cheeky hack to get the new error row into the datatable as a fully fledged row
                            dt.Rows.InsertAt(newRow, 0)
                        End If
                    Next
                    If unresolvedErrors.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, unresolvedErrors.ToArray)}")
                    End If
                    If .TeamLeaveAllowanceGrid.ErrorData.Rows.Count > unresolvedErrors.Count Then
                        Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.[ReadOnly]
                    Else
                        Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    End If
                    ' Unlike the team role grid, this branch does not change IsInsertable.
                    .TeamLeaveAllowanceGrid.IsDirty = True
                Else
                    Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    .TeamLeaveAllowanceGrid.IsDirty = False
                End If
                .TeamLeaveAllowanceGrid.ErrorData = Nothing
                .TeamLeaveAllowanceGrid.RefreshGrid(dt, Nothing)
                .TeamLeaveAllowanceGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                .TeamLeaveAllowanceGrid.ControlPermissions.ApplyPermissionType()
            End With

        Catch eScreenDataException As ScreenDataException
            _cfg.SetAbortAndClose(eScreenDataException, eScreenDataException.Message, eScreenDataException.ParameterText, eScreenDataException.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBUser\DBUser.Details\DataBinder.vb", "Refresh_TeamLeaveAllowanceGrid")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBUser\DBUser.Details\DataBinder.vb", "Refresh_TeamLeaveAllowanceGrid")
        Finally
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Loads the tax authority, team role and project complexity lists into the grid's combo
    ''' columns. Any failed load throws ScreenDataException, which Refresh_DBUserTeamRoleGrid
    ''' catches and turns into an abort.
    ''' </summary>
    Private Sub RefreshGridCombos_DBUserTeamRoleGrid()
        With _cfg.Fields
            DBUserTeamRoleGrid_DATA.TaxAuthorityID_CACHEITEM = RENNONOR.DataLayer.TaxAuthority.Get()
            If Not (DBUserTeamRoleGrid_DATA.TaxAuthorityID_CACHEITEM.Success) Then Throw New ScreenDataException(DBUserTeamRoleGrid_DATA.TaxAuthorityID_CACHEITEM)
            .DBUserTeamRoleGrid.SetComboData(Fields.DBUserTeamRoleGrid_Columns.TaxAuthorityID, DBUserTeamRoleGrid_DATA.TaxAuthorityID_CACHEITEM?.Data)

            DBUserTeamRoleGrid_DATA.TeamRoleID_CACHEITEM = RENNONOR.DataLayer.TeamRole.Get()
            If Not (DBUserTeamRoleGrid_DATA.TeamRoleID_CACHEITEM.Success) Then Throw New ScreenDataException(DBUserTeamRoleGrid_DATA.TeamRoleID_CACHEITEM)
            .DBUserTeamRoleGrid.SetComboData(Fields.DBUserTeamRoleGrid_Columns.TeamRoleID, DBUserTeamRoleGrid_DATA.TeamRoleID_CACHEITEM?.Data)

            DBUserTeamRoleGrid_DATA.MaxProjectComplexityID_CACHEITEM = RENNONOR.DataLayer.ProjectComplexity.Get()
            If Not (DBUserTeamRoleGrid_DATA.MaxProjectComplexityID_CACHEITEM.Success) Then Throw New ScreenDataException(DBUserTeamRoleGrid_DATA.MaxProjectComplexityID_CACHEITEM)
            .DBUserTeamRoleGrid.SetComboData(Fields.DBUserTeamRoleGrid_Columns.MaxProjectComplexityID, DBUserTeamRoleGrid_DATA.MaxProjectComplexityID_CACHEITEM?.Data)

        End With
    End Sub

    ''' <summary>
    ''' The subtitle is the display name text as it stands, which is empty or Nothing for a new user
    ''' until one is typed.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
        Dim subTitle As String = _cfg.Fields.DisplayNameTextBox.Value
        Return subTitle
    End Function

    ''' <summary>
    ''' Only checks working hours against the text box's MinValue, and an empty value passes. For
    ''' example, with a MinValue of 4 and a value of 2, the message ends with "(4)" and the method
    ''' returns False.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim errorList As List(Of String) = New List(Of String)
            If .WorkingHoursTextBox.Value IsNot Nothing AndAlso .WorkingHoursTextBox.Value < .WorkingHoursTextBox.MinValue Then errorList.Add($"* Standard Working Hours is less than the minimum value ({ .WorkingHoursTextBox.MinValue})")

            ' All collected messages are shown together, one per line. The return value is True
            ' only when the list is empty.
            If errorList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorList))
            Return errorList.Count = 0
        End With
    End Function

    ''' <summary>
    ''' Passes the current DBUserID (empty for a new user) together with every control value. On
    ''' success the returned ID replaces DBUserID, so a new user gets its ID and later refreshes and
    ''' grid loads use it. On failure only non-validation results are logged, but the user message
    ''' is always shown.
    ''' </summary>
    Public Function Main_Save() As Boolean
        Dim saveResult As ProcResult

        With _cfg.Fields
            saveResult = RENNONOR.DataLayer.DBUser.Save(.DBUserID, .EmailAddressTextBox.Value, .IsActiveCheckBox.IsChecked, .UserInitialsTextBox.Value, .UserNameTextBox.Value, .UserRoleIDComboBox.SelectedValue, .PhoneNoTextBox.Value, .JobTitleIDComboBox.SelectedValue, .LeaveApproverUIDComboBox.SelectedValue, .LocationIDComboBox.SelectedValue, .UserGroupIDComboBox.SelectedValue, .WorkingHoursTextBox.Value, .WorkPatternIDComboBox.SelectedValue, .CCHReportNameTextBox.Value, .CoachUIDComboBox.SelectedValue, .DisplayNameTextBox.Value, .EndDateDatePicker.Value, .StartDateDatePicker.Value, .AlternativeLeaveApproverUIDComboBox.SelectedValue, .HasTwoFactorCheckBox.IsChecked, .CAFNoTextBox.Value, .CPANoTextBox.Value, .PTINNoTextBox.Value)
            If saveResult.Success Then
                .DBUserID = saveResult.ReturnValue
                IsDirty = False
            Else
                If saveResult.IsNotValidation Then MainForm.LogScreenProcResultError(saveResult, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBUser\DBUser.Details\DataBinder.vb", "Main_Save")
                MessageBoxHelper.ShowOK(saveResult.UserErrorMessage)
            End If
            ' The row-version flag is copied from the result whether the save succeeded or not.
            _cfg.HasRowVersionValidation = saveResult.HasRowVersionValidation
            Return (saveResult.Success)
        End With
    End Function

    ''' <summary>
    ''' When the grid is not dirty both loops are skipped and the result comes from IsSuccess as it
    ''' stands. Otherwise the counts are reset, flagged deletions run first, then changed rows that
    ''' are not deleted are saved, so a row both changed and deleted is only deleted. Each failure
    ''' is flagged on the row and copied into ErrorData for the next refresh to merge back.
    ''' </summary>
    Public Function DBUserTeamRoleGrid_Save() As Boolean
        With _cfg.Fields
            If .DBUserTeamRoleGrid.IsDirty Then
                .DBUserTeamRoleGrid.ResetCounts()

                ' Only rows whose IsDeleted equals True are deleted, so an empty value counts as
                ' not deleted.
                For Each changedRow As DataRow In .DBUserTeamRoleGrid.Data.AsEnumerable _
                .Where(Function(deletedRow) deletedRow.Field(Of Boolean?)(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ISDELETED.ColumnName) = True) _
                .Select(Function(deletedRow) deletedRow)

                    ' Deletes by the row's DBUserTeamRoleID.
                    Dim rowResult = RENNONOR.DataLayer.DBUserTeamRole.Delete(changedRow.Field(Of Integer?)(DBUserTeamRole.Fields.DBUSERTEAMROLEID))
                    If Not (rowResult.Success) Then
                        If rowResult.IsNotValidation Then MainForm.LogScreenProcResultError(rowResult, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBUser\DBUser.Details\DataBinder.vb", "DBUserTeamRoleGrid_Save")
                        changedRow.SetField(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ERRORTEXT.ColumnName, rowResult.UserErrorMessage)
                        changedRow.SetField(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        ' ErrorData is created on the first failure as an empty copy of the grid
                        ' table's schema, so ImportRow can add the failed row with all its
                        ' columns, error text included.
                        If .DBUserTeamRoleGrid.ErrorData Is Nothing Then .DBUserTeamRoleGrid.ErrorData = .DBUserTeamRoleGrid.Data.Clone
                        .DBUserTeamRoleGrid.ErrorData.ImportRow(changedRow)
                        .DBUserTeamRoleGrid.ErrorCount += 1
                    Else
                        .DBUserTeamRoleGrid.SuccessCount += 1
                    End If
                Next

                ' Selects rows marked changed and not deleted. These include rows added by the
                ' user, because HasChanged is what picks them up.
                For Each changedRow As DataRow In .DBUserTeamRoleGrid.Data.AsEnumerable _
                .Where(Function(row) row.Field(Of Boolean?)(Fields.DBUserTeamRoleGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not row.Field(Of Boolean?)(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ISDELETED.ColumnName)) _
                .Select(Function(row) row)

                    ' The user ID sent is the row's own DBUSERID column, not the screen's
                    ' DBUserID.
                    Dim rowResult = RENNONOR.DataLayer.DBUserTeamRole.Save(changedRow.Field(Of Integer?)(DBUserTeamRole.Fields.DBUSERID), changedRow.Field(Of Integer?)(DBUserTeamRole.Fields.DBUSERTEAMROLEID), changedRow.Field(Of Integer?)(DBUserTeamRole.Fields.MAXPROJECTCOMPLEXITYID), changedRow.Field(Of Integer?)(DBUserTeamRole.Fields.TEAMROLEID), changedRow.Field(Of Decimal?)(DBUserTeamRole.Fields.TARGETWORKLOADPERCENT), changedRow.Field(Of Integer?)(DBUserTeamRole.Fields.TAXAUTHORITYID))
                    If Not (rowResult.Success) Then
                        If rowResult.IsNotValidation Then MainForm.LogScreenProcResultError(rowResult, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBUser\DBUser.Details\DataBinder.vb", "DBUserTeamRoleGrid_Save")
                        changedRow.SetField(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ERRORTEXT.ColumnName, rowResult.UserErrorMessage)
                        changedRow.SetField(Fields.DBUserTeamRoleGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        If .DBUserTeamRoleGrid.ErrorData Is Nothing Then .DBUserTeamRoleGrid.ErrorData = .DBUserTeamRoleGrid.Data.Clone
                        .DBUserTeamRoleGrid.ErrorData.ImportRow(changedRow)
                        .DBUserTeamRoleGrid.ErrorCount += 1
                    Else
                        .DBUserTeamRoleGrid.SuccessCount += 1
                    End If
                Next
            End If

            Return (.DBUserTeamRoleGrid.IsSuccess)
        End With
    End Function

    ''' <summary>
    ''' Only updates changed rows that are not deleted, and no delete loop runs for this grid.
    ''' Failures follow the same error-row path as the team role grid.
    ''' </summary>
    Public Function TeamLeaveAllowanceGrid_Save() As Boolean
        With _cfg.Fields
            If .TeamLeaveAllowanceGrid.IsDirty Then
                .TeamLeaveAllowanceGrid.ResetCounts()

                For Each changedRow As DataRow In .TeamLeaveAllowanceGrid.Data.AsEnumerable _
                .Where(Function(row) row.Field(Of Boolean?)(Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not row.Field(Of Boolean?)(Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_ISDELETED.ColumnName)) _
                .Select(Function(row) row)

                    ' Sends the leave allowance, the sick leave allowance and the row ID; the
                    ' row's LeaveYear is not passed.
                    Dim rowResult = RENNONOR.DataLayer.TeamLeaveAllowance.Save(changedRow.Field(Of Integer?)(TeamLeaveAllowance.Fields.LEAVEALLOWANCE), changedRow.Field(Of Integer?)(TeamLeaveAllowance.Fields.SICKLEAVEALLOWANCE), changedRow.Field(Of Integer?)(TeamLeaveAllowance.Fields.TEAMLEAVEALLOWANCEID))
                    If Not (rowResult.Success) Then
                        If rowResult.IsNotValidation Then MainForm.LogScreenProcResultError(rowResult, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBUser\DBUser.Details\DataBinder.vb", "TeamLeaveAllowanceGrid_Save")
                        changedRow.SetField(Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_ERRORTEXT.ColumnName, rowResult.UserErrorMessage)
                        changedRow.SetField(Fields.TeamLeaveAllowanceGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        If .TeamLeaveAllowanceGrid.ErrorData Is Nothing Then .TeamLeaveAllowanceGrid.ErrorData = .TeamLeaveAllowanceGrid.Data.Clone
                        .TeamLeaveAllowanceGrid.ErrorData.ImportRow(changedRow)
                        .TeamLeaveAllowanceGrid.ErrorCount += 1
                    Else
                        .TeamLeaveAllowanceGrid.SuccessCount += 1
                    End If
                Next
            End If

            Return (.TeamLeaveAllowanceGrid.IsSuccess)
        End With
    End Function

    ''' <summary>
    ''' Deletes the user by the current DBUserID. On failure only non-validation results are logged,
    ''' and the user always sees the message. IsDirty is not changed either way.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim deleteResult As ProcResult

        deleteResult = RENNONOR.DataLayer.DBUser.Delete(_cfg.Fields.DBUserID)
        If deleteResult.Success Then
            Return True
        Else
            If deleteResult.IsNotValidation Then MainForm.LogScreenProcResultError(deleteResult, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBUser\DBUser.Details\DataBinder.vb", "Delete")
            MessageBoxHelper.ShowOK(deleteResult.UserErrorMessage)
            Return False
        End If
    End Function

End Class
End Namespace
