' Loads filter lookups and grid data for a screen that shows project quality by team member, by
' team member role and as a report list, working through the controls that the shared
' configuration exposes as Fields. Each grid refresher reads the main filter values (plus its
' tab's team role filter where it has one) and fetches a table into a module-level cache item. It
' adds five bookkeeping columns, merges any error rows held on the grid back into the fresh table,
' then binds the table and applies permissions. The grid refreshers read the combo and date values
' that RefreshMainFilters and the tab filter refreshers set up. Failures are recorded through the
' configuration's abort-and-close state, and the main form's critical error handler runs when that
' state is set.
Imports System.ComponentModel
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.MVC
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Views
Imports Telerik.WinControls.UI

Namespace ProjectQuality_TeamMemberPerformance.Details
    ''' <summary>
    ''' Keeps no grid data of its own: fetched tables and lookup lists go into module-level holders
    ''' such as ProjectQuality_ByTeamMemberGrid_DATA and FILTER_PANEL_DATA, and every control is
    ''' reached through _cfg.Fields.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' Supplies the field controls, spawn parameters, initialisation flags and abort-and-close
        ''' state that every method here depends on.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Is set to False in the constructor and is not written anywhere else in this class; each
        ''' grid keeps its own IsDirty flag, which the refreshers set instead.
        ''' </summary>
        Public Property IsDirty As Boolean

        Public Sub New(configuration As Configuration)

            IsDirty = False
            _cfg = configuration

        End Sub

#Region "PROJECTQUALITY_BYTEAMMEMBER GRID REFRESHERS"

        ''' <summary>
        ''' Fetches the by-team-member table, merges any pending error rows into it by
        ''' TeamMemberUID, and then binds the result to the grid.
        ''' </summary>
        Public Sub Refresh_ProjectQuality_ByTeamMemberGrid()

            Dim f As Fields = _cfg.Fields

            Try

                ' Arguments go in this order: job title group, parent user group, team member,
                ' location, date from, date to. The pickers are cast to DateTimePicker so their
                ' nullable Value can be read, and the new cache item replaces whatever the
                ' previous refresh stored.
                ProjectQuality_ByTeamMemberGrid_DATA.CacheItem = RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.Get(f.JobTitleGroupIDFilterComboBox.SelectedValue, f.ParentUserGroupIDFilterComboBox.SelectedValue, f.TeamMemberUIDFilterComboBox.SelectedValue, f.LocationIDFilterComboBox.SelectedValue, CType(f.DateFromFilterDatePicker, DateTimePicker).Value, CType(f.DateToFilterDatePicker, DateTimePicker).Value)

                ' Turning a failed result into a ScreenDataException routes it to the first Catch,
                ' which passes its message, parameter text and user message to the abort handler.
                If Not ProjectQuality_ByTeamMemberGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ProjectQuality_ByTeamMemberGrid_DATA.CacheItem)

                With f.ProjectQuality_ByTeamMemberGrid
                    ' Only sets the runtime permission on the grid; it takes effect when
                    ' ApplyPermissionType runs after the grid is refreshed.
                    CType(.ControlPermissions, IControlPermissions).RuntimePermissionType = PermissionType.Readwrite
                End With

                With ProjectQuality_ByTeamMemberGrid_DATA.CacheItem.Data

                    ' Error rows are copied below by ItemArray, which matches values by position,
                    ' so after these five columns are added the table's column order must match
                    ' the layout of ErrorData. The defaults mark every fetched row as valid, not
                    ' deleted, unchanged, with no error and an empty error text.
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' ErrorData holds rows carrying error flags and text from an earlier pass;
                    ' when it is present they are laid over the freshly fetched rows before
                    ' binding.
                    If f.ProjectQuality_ByTeamMemberGrid.ErrorData IsNot Nothing Then

                        Dim unmatchedRows As New List(Of String)

                        For Each ErrorRow As DataRow In f.ProjectQuality_ByTeamMemberGrid.ErrorData.Rows

                            ' The key decides where each error row goes: a null key cannot match a
                            ' fetched row, so that row is added as a new row at the top.
                            Dim TeamMemberUID As Integer? = ErrorRow.Field(Of Integer?)(Fields.ProjectQuality_ByTeamMemberGrid_Columns.TeamMemberUID.ColumnName)

                            If TeamMemberUID IsNot Nothing Then

                                ' Try to find matching row in data table
                                Dim Matches = .Rows.Cast(Of DataRow).Where(Function(r) r.Field(Of Integer?)(Fields.ProjectQuality_ByTeamMemberGrid_Columns.TeamMemberUID.ColumnName) = TeamMemberUID).
                                    Select(Function(row) row)

                                ' The match compares nullable integers, so fetched rows with a
                                ' null TeamMemberUID never match; when several rows match, only
                                ' the first one is used.
                                If Not Matches.Any Then

                                    ' For the message, the error text is cut from its first "*"
                                    ' onward. For example, a key of 42 with text "x * Value
                                    ' required" becomes the key column name, ": 42", a line break,
                                    ' then "* Value required".
                                    Dim ErrorText As String = ErrorRow.Field(Of String)(Fields.ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    unmatchedRows.Add($"{Fields.ProjectQuality_ByTeamMemberGrid_Columns.TeamMemberUID.ColumnName}: {TeamMemberUID}{vbCrLf}{ErrorText.Substring(ErrorText.IndexOf("*"c))}{vbCrLf}" & "")

                                Else

                                    ' Overwrites the whole fetched row, including its error flag
                                    ' and text columns, so the grid shows the row's values and
                                    ' error state as they were held in ErrorData.
                                    Dim MatchedRow As DataRow = Matches(0)
                                    .Rows(.Rows.IndexOf(MatchedRow)).ItemArray = ErrorRow.ItemArray

                                End If

                            Else

                                ' The new row takes the error row's values and is inserted at
                                ' index 0, which puts unmatched new rows above the fetched data.
                                Dim NewRow As DataRow = .NewRow
                                NewRow.ItemArray = ErrorRow.ItemArray
                                .Rows.InsertAt(NewRow, 0)

                            End If

                        Next

                        ' Reports every unmatched error row in one dialog instead of one dialog
                        ' per row.
                        If unmatchedRows.Count > 0 Then

                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, unmatchedRows.ToArray)}", False)

                        End If

                        ' The error button column stays visible as read-only if at least one error
                        ' row was placed on the grid. For example, 3 error rows with 1 unmatched
                        ' gives 3 > 1, so it is Readonly; 2 rows with 2 unmatched gives Hidden.
                        If f.ProjectQuality_ByTeamMemberGrid.ErrorData.Rows.Count > unmatchedRows.Count Then

                            Fields.ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ERRORBUTTON.
                                ControlPermissions.DesignPermissionType = PermissionType.Readonly

                        Else

                            Fields.ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ERRORBUTTON.
                                ControlPermissions.DesignPermissionType = PermissionType.Hidden

                        End If

                        ' Marks the grid dirty because its contents now include merged error rows
                        ' instead of only the fetched data.
                        f.ProjectQuality_ByTeamMemberGrid.IsDirty = True

                    Else

                        ' With no error rows to merge there are no error texts to show, so the
                        ' error button column is hidden and the grid starts clean.
                        Fields.ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ERRORBUTTON.
                            ControlPermissions.DesignPermissionType = PermissionType.Hidden

                        f.ProjectQuality_ByTeamMemberGrid.IsDirty = False

                    End If

                    ' Clearing ErrorData ensures the next refresh does not merge the same error
                    ' rows a second time.
                    f.ProjectQuality_ByTeamMemberGrid.ErrorData = Nothing

                    ' Binding happens only after the merge, so the grid receives the combined
                    ' table in one pass.
                    f.ProjectQuality_ByTeamMemberGrid.RefreshGrid(ProjectQuality_ByTeamMemberGrid_DATA.CacheItem.Data, Nothing)

                End With

                ' Applied last so that the runtime grid permission and the error button column's
                ' design permission set above both take effect together.
                CType(f.ProjectQuality_ByTeamMemberGrid.ControlPermissions, IControlPermissions).ApplyPermissionType()

            Catch ex As ScreenDataException

                ' Passes the data layer's message, parameter text and user-facing message along
                ' with the exception.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                ' Any other exception is recorded with only the exception itself.
                _cfg.SetAbortAndClose(ex)

            Finally

                ' Runs even after a failure so that the screen-level critical error handling
                ' happens whenever either Catch has set the abort state.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Follows the same steps as the by-team-member refresher and also uses the role tab's team
        ''' role filter. Error rows are still matched on TeamMemberUID, so if several fetched rows
        ''' share one UID, only the first is overwritten.
        ''' </summary>
        Public Sub Refresh_ProjectQuality_ByTeamMemberRoleGrid()

            Dim f As Fields = _cfg.Fields

            Try

                ' The tab's team role filter is passed between the team member and location
                ' values; the dates come last, as in the other refreshers.
                ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem = RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.Get(f.JobTitleGroupIDFilterComboBox.SelectedValue, f.ParentUserGroupIDFilterComboBox.SelectedValue, f.TeamMemberUIDFilterComboBox.SelectedValue, f.ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox.SelectedValue, f.LocationIDFilterComboBox.SelectedValue, CType(f.DateFromFilterDatePicker, DateTimePicker).Value, CType(f.DateToFilterDatePicker, DateTimePicker).Value)

                If Not ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem)

                With f.ProjectQuality_ByTeamMemberRoleGrid
                    CType(.ControlPermissions, IControlPermissions).RuntimePermissionType = PermissionType.Readwrite
                End With

                ' The five bookkeeping columns and the positional ItemArray copy below follow the
                ' same layout rule as the by-team-member grid.
                With ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem.Data

                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    If f.ProjectQuality_ByTeamMemberRoleGrid.ErrorData IsNot Nothing Then

                        Dim unmatchedRows As New List(Of String)

                        For Each ErrorRow As DataRow In f.ProjectQuality_ByTeamMemberRoleGrid.ErrorData.Rows

                            ' A null TeamMemberUID means the error row cannot be matched and is
                            ' inserted at index 0 as a new row.
                            Dim TeamMemberUID As Integer? = ErrorRow.Field(Of Integer?)(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.TeamMemberUID.ColumnName)

                            If TeamMemberUID IsNot Nothing Then

                                ' Try to find matching row in data table
                                Dim Matches = .Rows.Cast(Of DataRow).Where(Function(r) r.Field(Of Integer?)(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.TeamMemberUID.ColumnName) = TeamMemberUID).
                                    Select(Function(row) row)

                                If Not Matches.Any Then

                                    Dim ErrorText As String = ErrorRow.Field(Of String)(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    unmatchedRows.Add($"{Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.TeamMemberUID.ColumnName}: {TeamMemberUID}{vbCrLf}{ErrorText.Substring(ErrorText.IndexOf("*"c))}{vbCrLf}" & "")

                                Else

                                    Dim MatchedRow As DataRow = Matches(0)
                                    .Rows(.Rows.IndexOf(MatchedRow)).ItemArray = ErrorRow.ItemArray

                                End If

                            Else

                                Dim NewRow As DataRow = .NewRow
                                NewRow.ItemArray = ErrorRow.ItemArray
                                .Rows.InsertAt(NewRow, 0)

                            End If

                        Next

                        If unmatchedRows.Count > 0 Then

                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, unmatchedRows.ToArray)}", False)

                        End If

                        ' Read-only when at least one error row reached the grid, hidden when
                        ' every error row was unmatched.
                        If f.ProjectQuality_ByTeamMemberRoleGrid.ErrorData.Rows.Count > unmatchedRows.Count Then

                            Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ERRORBUTTON.
                                ControlPermissions.DesignPermissionType = PermissionType.Readonly

                        Else

                            Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ERRORBUTTON.
                                ControlPermissions.DesignPermissionType = PermissionType.Hidden

                        End If

                        ' Marks the grid dirty because merged error rows now sit among the fetched
                        ' rows.
                        f.ProjectQuality_ByTeamMemberRoleGrid.IsDirty = True

                    Else

                        Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ERRORBUTTON.
                            ControlPermissions.DesignPermissionType = PermissionType.Hidden

                        f.ProjectQuality_ByTeamMemberRoleGrid.IsDirty = False

                    End If

                    ' Cleared after the merge so the same error rows are not applied again on the
                    ' next refresh.
                    f.ProjectQuality_ByTeamMemberRoleGrid.ErrorData = Nothing

                    f.ProjectQuality_ByTeamMemberRoleGrid.RefreshGrid(ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem.Data, Nothing)

                End With

                CType(f.ProjectQuality_ByTeamMemberRoleGrid.ControlPermissions, IControlPermissions).ApplyPermissionType()

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Follows the same steps as the other grid refreshers, except that error rows are matched
        ''' on ProjectQualityID instead of TeamMemberUID.
        ''' </summary>
        Public Sub Refresh_ProjectQuality_ReportGrid()

            Dim f As Fields = _cfg.Fields

            Try

                ' Passes the report tab's team role filter before location, and Nothing as the
                ' sixth argument, ahead of the two dates.
                ProjectQuality_ReportGrid_DATA.CacheItem = RENNONOR.DataLayer.ProjectQuality_ReportList.Get(f.JobTitleGroupIDFilterComboBox.SelectedValue, f.ParentUserGroupIDFilterComboBox.SelectedValue, f.TeamMemberUIDFilterComboBox.SelectedValue, f.ProjectQuality_Report_TeamRoleIDFilterComboBox.SelectedValue, f.LocationIDFilterComboBox.SelectedValue, Nothing, CType(f.DateFromFilterDatePicker, DateTimePicker).Value, CType(f.DateToFilterDatePicker, DateTimePicker).Value)

                If Not ProjectQuality_ReportGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ProjectQuality_ReportGrid_DATA.CacheItem)

                With f.ProjectQuality_ReportGrid
                    CType(.ControlPermissions, IControlPermissions).RuntimePermissionType = PermissionType.Readwrite
                End With

                With ProjectQuality_ReportGrid_DATA.CacheItem.Data

                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ReportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    If f.ProjectQuality_ReportGrid.ErrorData IsNot Nothing Then

                        Dim unmatchedRows As New List(Of String)

                        For Each ErrorRow As DataRow In f.ProjectQuality_ReportGrid.ErrorData.Rows

                            ' A null ProjectQualityID means the row cannot be matched against
                            ' fetched rows, so it is inserted at the top.
                            Dim ProjectQualityID As Integer? = ErrorRow.Field(Of Integer?)(Fields.ProjectQuality_ReportGrid_Columns.ProjectQualityID.ColumnName)

                            If ProjectQualityID IsNot Nothing Then

                                ' Try to find matching row in data table
                                Dim Matches = .Rows.Cast(Of DataRow).Where(Function(r) r.Field(Of Integer?)(Fields.ProjectQuality_ReportGrid_Columns.ProjectQualityID.ColumnName) = ProjectQualityID).
                                    Select(Function(row) row)

                                If Not Matches.Any Then

                                    Dim ErrorText As String = ErrorRow.Field(Of String)(Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Lists the row by its ProjectQualityID column name and value,
                                    ' followed by its error text from the first "*" onward.
                                    unmatchedRows.Add($"{Fields.ProjectQuality_ReportGrid_Columns.ProjectQualityID.ColumnName}: {ProjectQualityID}{vbCrLf}{ErrorText.Substring(ErrorText.IndexOf("*"c))}{vbCrLf}" & "")

                                Else

                                    Dim MatchedRow As DataRow = Matches(0)
                                    .Rows(.Rows.IndexOf(MatchedRow)).ItemArray = ErrorRow.ItemArray

                                End If

                            Else

                                Dim NewRow As DataRow = .NewRow
                                NewRow.ItemArray = ErrorRow.ItemArray
                                .Rows.InsertAt(NewRow, 0)

                            End If

                        Next

                        If unmatchedRows.Count > 0 Then

                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, unmatchedRows.ToArray)}", False)

                        End If

                        ' Read-only when at least one error row reached the grid, hidden when
                        ' every error row was unmatched.
                        If f.ProjectQuality_ReportGrid.ErrorData.Rows.Count > unmatchedRows.Count Then

                            Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ERRORBUTTON.
                                ControlPermissions.DesignPermissionType = PermissionType.Readonly

                        Else

                            Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ERRORBUTTON.
                                ControlPermissions.DesignPermissionType = PermissionType.Hidden

                        End If

                        f.ProjectQuality_ReportGrid.IsDirty = True

                    Else

                        Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ERRORBUTTON.
                            ControlPermissions.DesignPermissionType = PermissionType.Hidden

                        f.ProjectQuality_ReportGrid.IsDirty = False

                    End If

                    ' Cleared after the merge so the same error rows are not applied again on the
                    ' next refresh.
                    f.ProjectQuality_ReportGrid.ErrorData = Nothing

                    f.ProjectQuality_ReportGrid.RefreshGrid(ProjectQuality_ReportGrid_DATA.CacheItem.Data, Nothing)

                End With

                CType(f.ProjectQuality_ReportGrid.ControlPermissions, IControlPermissions).ApplyPermissionType()

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region

#Region "MAIN FILTER REFRESHERS"

        ''' <summary>
        ''' Fills the four main filter combo boxes from the data layer and, before the screen is
        ''' initialised, clears the filters and then applies any spawn values. It has no Try block,
        ''' so a failed lookup's ScreenDataException reaches the caller.
        ''' </summary>
        Public Sub RefreshMainFilters()

            Dim f As Fields = _cfg.Fields

            ' Suppress events so that there is no false trigger that data has changed
            WFSV.IsSuppressEvents = True

            ' Check initialisation status variable to determine if the screen is loading or not

            If Not _cfg.IsInitialised Then

                ' On first load every main filter starts empty, so values left from an earlier
                ' state never carry into a new screen.
                CType(f.DateFromFilterDatePicker, DateTimePicker).Value = Nothing
                CType(f.DateToFilterDatePicker, DateTimePicker).Value = Nothing
                f.TeamMemberUIDFilterComboBox.SelectedValue = Nothing
                f.JobTitleGroupIDFilterComboBox.SelectedValue = Nothing
                f.ParentUserGroupIDFilterComboBox.SelectedValue = Nothing
                f.LocationIDFilterComboBox.SelectedValue = Nothing

            End If

            ' Spawn dates are applied only when the screen is not yet initialised and the spawn
            ' call actually supplied values.
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then CType(f.DateFromFilterDatePicker, DateTimePicker).Value = _cfg.SpawnParameters.DateFrom

            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then CType(f.DateToFilterDatePicker, DateTimePicker).Value = _cfg.SpawnParameters.DateTo

            ' The team member list is loaded with two Nothing arguments and False.
            FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, False)

            If Not FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM, False, False)

            ' The combo is bound to the user ID as its value and the display name as its text
            ' before any spawn value is selected, so the selection can find its item in the list.
            f.TeamMemberUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUSERID, DBUser_SimpleList.Fields.DISPLAYNAME)

            ' Only replace filter value from spawn parameters when screen first initialises and replacement value is supplied
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then f.TeamMemberUIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.TeamMemberUID

            FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM = RENNONOR.DataLayer.JobTitleGroup.Get()

            If Not FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM, False, False)

            ' Binds job title group IDs as values and their names as display text.
            f.JobTitleGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.JobTitleGroup.Fields.JOBTITLEGROUPID, TELRAREL.Common.DAL.Silos.JobTitleGroup.Fields.JOBTITLEGROUPNAME)

            ' Only replace filter value from spawn parameters when screen first initialises and replacement value is supplied
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then f.JobTitleGroupIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.JobTitleGroupID

            FILTER_PANEL_DATA.ParentUserGroupID_CACHEITEM = RENNONOR.DataLayer.ParentUserGroup.Get()

            If Not FILTER_PANEL_DATA.ParentUserGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ParentUserGroupID_CACHEITEM, False, False)

            ' Binds parent user group IDs as values and their names as display text.
            f.ParentUserGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ParentUserGroupID_CACHEITEM.Data, ParentUserGroup.Fields.PARENTUSERGROUPID, ParentUserGroup.Fields.PARENTUSERGROUPNAME)

            ' Only replace filter value from spawn parameters when screen first initialises and replacement value is supplied
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then f.ParentUserGroupIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ParentUserGroupID

            ' The location list is loaded with False and Nothing as its arguments.
            FILTER_PANEL_DATA.LocationID_CACHEITEM = RENNONOR.DataLayer.Location.Get(False, Nothing)

            If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)

            f.LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.Location.Fields.LOCATIONID, TELRAREL.Common.DAL.Silos.Location.Fields.LOCATIONNAME)

            ' Only replace filter value from spawn parameters when screen first initialises and replacement value is supplied
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then f.LocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.LocationID

            ' Events are re-enabled only after every combo has been filled and any spawn values
            ' set, so none of those changes counts as a user change.
            WFSV.IsSuppressEvents = False

            ' Filter permission will be enabled if filter valid. This is slightly different behaviour from FilterPanelClear button which
            ' is enabled when filter not Dirty (changed)

            If _cfg.DataBinder.Filters_IsValid Then
                ' Filters_IsValid decides visibility: the filter button is writable when both
                ' dates pass validation and hidden otherwise.
                CType(f.FilterPanelFilterButton, BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Readwrite
            Else
                CType(f.FilterPanelFilterButton, BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

        End Sub

#End Region

#Region "TAB FILTER AND TAB FILTER FILL REFRESHERS"

        ''' <summary>
        ''' Loads the team role list for the role tab's filter combo. Failures go through the same
        ''' abort-and-close path as the grid refreshers.
        ''' </summary>
        Public Sub RefreshTabFilters_ProjectQuality_ByTeamMemberRoleTab()

            Try

                Dim f As Fields = _cfg.Fields

                ' The team role list is loaded with Nothing, False and True as its arguments.
                TAB_PROJECTQUALITY_BYTEAMMEMBERROLE_FILTER_DATA.TeamRoleID_CACHEITEM = RENNONOR.DataLayer.TeamRole.Get(Nothing, False, True)

                If Not TAB_PROJECTQUALITY_BYTEAMMEMBERROLE_FILTER_DATA.TeamRoleID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_PROJECTQUALITY_BYTEAMMEMBERROLE_FILTER_DATA.TeamRoleID_CACHEITEM)

                ' Suppression covers only the Initialize call, so rebinding the combo does not
                ' fire change handling.
                WFSV.IsSuppressEvents = True

                f.ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox.Initialize(TAB_PROJECTQUALITY_BYTEAMMEMBERROLE_FILTER_DATA.TeamRoleID_CACHEITEM.Data, TeamRole.Fields.TEAMROLEID, TeamRole.Fields.TEAMROLENAME)

                WFSV.IsSuppressEvents = False

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Loads the team role list for the report tab's filter combo and, before the tab is
        ''' initialised, selects any team role supplied by the spawn call.
        ''' </summary>
        Public Sub RefreshTabFilters_ProjectQuality_ReportTab()

            Try

                Dim f As Fields = _cfg.Fields

                Dim TeamRoleID As Integer? = Nothing
                ' Makes the same call as the role tab, passing a Nothing team role ID through a
                ' local variable.
                TAB_PROJECTQUALITY_REPORT_FILTER_DATA.TeamRoleID_CACHEITEM = RENNONOR.DataLayer.TeamRole.Get(TeamRoleID, False, True)

                If Not TAB_PROJECTQUALITY_REPORT_FILTER_DATA.TeamRoleID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_PROJECTQUALITY_REPORT_FILTER_DATA.TeamRoleID_CACHEITEM)

                WFSV.IsSuppressEvents = True

                f.ProjectQuality_Report_TeamRoleIDFilterComboBox.Initialize(TAB_PROJECTQUALITY_REPORT_FILTER_DATA.TeamRoleID_CACHEITEM.Data, TeamRole.Fields.TEAMROLEID, TeamRole.Fields.TEAMROLENAME)

                WFSV.IsSuppressEvents = False

                ' The spawn team role is applied only before the report tab is initialised and
                ' only when a value was supplied. It is set after events are re-enabled, so unlike
                ' the main filter spawn values this selection is not suppressed.
                If _cfg.SpawnParameters.ProjectQuality_Report_TeamRoleID.HasValue AndAlso Not _cfg.ProjectQuality_ReportTab_IsInitialised Then
                    f.ProjectQuality_Report_TeamRoleIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProjectQuality_Report_TeamRoleID
                End If

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region

#Region "MAIN AND TAB FILTER VALIDATION"

        ''' <summary>
        ''' Both dates are required, and each must lie within its own picker's MinValue and MaxValue
        ''' range; for example, a cleared DateFrom returns False at the first check.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            With _cfg.Fields

                If CType(.DateFromFilterDatePicker, DateTimePicker).Value Is Nothing Then Return False
                If CType(.DateToFilterDatePicker, DateTimePicker).Value Is Nothing Then Return False

                ' Each date is compared with its own picker's range, so the two pickers can carry
                ' different limits.
                If CType(.DateFromFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(.DateFromFilterDatePicker, DateTimePicker).Value < CType(.DateFromFilterDatePicker, DateTimePicker).MinValue Then Return False
                If CType(.DateFromFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(.DateFromFilterDatePicker, DateTimePicker).Value > CType(.DateFromFilterDatePicker, DateTimePicker).MaxValue Then Return False

                If CType(.DateToFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(.DateToFilterDatePicker, DateTimePicker).Value < CType(.DateToFilterDatePicker, DateTimePicker).MinValue Then Return False
                If CType(.DateToFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(.DateToFilterDatePicker, DateTimePicker).Value > CType(.DateToFilterDatePicker, DateTimePicker).MaxValue Then Return False

                Return True

            End With

        End Function

        ''' <summary>
        ''' Returns True whatever the role tab's filter state is.
        ''' </summary>
        Public Function ProjectQuality_ByTeamMemberRoleTabFilters_IsValid() As Boolean

            With _cfg.Fields

                Return True

            End With

        End Function

        ''' <summary>
        ''' Returns True whatever the report tab's filter state is.
        ''' </summary>
        Public Function ProjectQuality_ReportTabFilters_IsValid() As Boolean

            With _cfg.Fields

                Return True

            End With

        End Function

#End Region

    End Class
End Namespace
