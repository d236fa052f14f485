' Loads and binds the data for a team-member KPI performance screen. It fills the filter combo
' boxes from the data layer, applies either defaults or the values passed in when the screen is
' spawned, and checks the date filters that enable the filter button. Each grid refresh follows
' the same steps: it calls a data-layer Get with the current filter values and stores the result
' in a shared cache item. It then adds bookkeeping columns, merges any pending ErrorData rows back
' in, and hands the table to the grid. All methods work through the controls in _cfg.Fields, and
' failures in the grid and tab refreshes mark the configuration for abort and call
' MainForm.ScreenCriticalError.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Enums.ControlEnums
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Silos

Namespace Project_DIRKPIPerformanceByTeamMember.Details

    ''' <summary>
    ''' Keeps no loaded data in its own fields. Results go into the cache holders referenced
    ''' unqualified below (the _DATA, FILTER_PANEL_DATA and TAB_..._FILTER_DATA items) and into the
    ''' controls reached through _cfg.Fields.
    ''' </summary>
    Public Class DataBinder

#Region " Declarations "

        ''' <summary>
        ''' The screen configuration, which gives access to the controls, spawn parameters,
        ''' initialisation state and abort flag. It is set once in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#End Region

#Region " Properties "

        ''' <summary>
        ''' A class-level dirty flag. The grid refresh methods here set each grid's own IsDirty
        ''' rather than this one.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#End Region

#Region " Constructors / Destructors / Initialization "

        ''' <summary>
        ''' Only stores the configuration; nothing is loaded until a refresh method is called.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

#End Region

#Region " Screen Element Refresh Methods "


        ''' <summary>
        ''' Reloads the summary grid from the filter panel values. Any exception, including one
        ''' raised while reading the filter controls, is caught below and routed to SetAbortAndClose
        ''' instead of reaching the caller.
        ''' </summary>
        Public Sub Refresh_Project_DIRKPIPerformanceByTeamMemberSummaryGrid()

            With _cfg.Fields

                Try

                    ' The summary list takes ten filter arguments and, unlike the member grid, no
                    ' KPI report status filter. The result is kept in the shared cache item, so
                    ' the loaded data stays reachable after this method returns.
                    Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = _
                        DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.Get(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .TeamRoleIDFilterComboBox.SelectedValue, .HasNoParentProjectFilterCheckBox.IsChecked.Value, _
                                                                                       .OfficeIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue, .JobTitleGroupIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue, .ParentUserGroupIDFilterComboBox.SelectedValue, .IsTeamMemberActiveFilterCheckBox.IsChecked.Value)
                    ' A failed load becomes a ScreenDataException built from the cache item. The
                    ' first Catch turns it into an abort that carries its parameter text and user
                    ' message.
                    If Not Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem)

                    ' The runtime permission is set before the reload, but it only takes effect
                    ' when ApplyPermissionType runs after RefreshGrid.
                    .Project_DIRKPIPerformanceByTeamMemberSummaryGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadOnly

                    Dim summaryData As DataTable = Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem.Data
                    With summaryData

                        ' The five bookkeeping columns are added before error rows are merged,
                        ' because assigning ItemArray throws when the array holds more values than
                        ' the table has columns. Their defaults mark every fetched row as valid,
                        ' not deleted, unchanged and error-free, with empty error text.
                        .Columns.Add(New Data.DataColumn(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        .Columns.Add(New Data.DataColumn(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        .Columns.Add(New Data.DataColumn(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        .Columns.Add(New Data.DataColumn(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        .Columns.Add(New Data.DataColumn(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' ErrorData holds rows carrying error flags and text, to be merged into
                        ' the freshly loaded table. Nothing means there is nothing to merge, which
                        ' leads to the Else branch.
                        If _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.ErrorData IsNot Nothing Then

                            Dim skippedRows As New Generic.List(Of String)

                            For Each errorRow As Data.DataRow In _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.ErrorData.Rows

                                ' TeamRoleID is the key that matches an error row to a loaded row.
                                ' An error row with no key is inserted rather than matched.
                                Dim TeamRoleID = errorRow.Field(Of Int32?)(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.TeamRoleID.ColumnName)

                                If TeamRoleID.HasValue Then

                                    ' A nullable comparison yields Nothing, which Where treats as
                                    ' no match, when either key is Nothing. So only rows with an
                                    ' equal non-null TeamRoleID are found.
                                    Dim newRow = (From row As Data.DataRow In .Rows
                                                  Where row.Field(Of Int32?)(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.TeamRoleID.ColumnName) = TeamRoleID
                                                  Select row)

                                    ' A keyed error row whose TeamRoleID no longer appears in the
                                    ' reloaded data cannot be shown, so it is recorded for the
                                    ' message instead. For example, key 7 with error text "x*Name
                                    ' required" adds "<column name>: 7", a line break, "*Name
                                    ' required" and a trailing line break.
                                    If Not newRow.Any Then

                                        Dim strErr = errorRow.Field(Of String)(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName)

                                        ' The error text is cut from its first asterisk (ChrW(42))
                                        ' onward, so only that part appears in the message.
                                        skippedRows.Add(String.Format("{0}{1}{2}{3}{4}{5}{6}",
                                                                                     Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.TeamRoleID.ColumnName, ": ", TeamRoleID, ControlChars.CrLf, strErr.Substring(strErr.IndexOf(ChrW(42))), ControlChars.CrLf, ""))

                                    Else

                                        'edit existing row, update error flags
                                        .Rows(.Rows.IndexOf(newRow(0))).ItemArray = errorRow.ItemArray
                                    End If

                                Else
                                    ' Error rows without a key are added at the top of the table.
                                    ' They carry all their values, including the bookkeeping and
                                    ' error columns.
                                    Dim newRow = .NewRow()
                                    newRow.ItemArray = errorRow.ItemArray
                                    .Rows.InsertAt(newRow, 0)
                                End If
                            Next

                            ' One message lists every skipped row, joined by line breaks, after
                            ' the whole ErrorData set has been processed.
                            If skippedRows.Count > 0 Then
                                MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & ControlChars.CrLf & ControlChars.CrLf & "Rows affected:" & ControlChars.CrLf & ControlChars.CrLf & String.Join(ControlChars.CrLf, skippedRows.ToArray), showProcessingMessage:=False)
                            End If

                            ' The choice counts merged and inserted rows together. For example,
                            ' with 3 error rows and 1 skipped, the result is Edit. Disabled is
                            ' used only when every error row was skipped.
                            If _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.ErrorData.Rows.Count > skippedRows.Count Then
                                Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Edit
                            Else
                                Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                            End If

                            ' The grid is flagged dirty whenever ErrorData was present, even if
                            ' every error row was skipped.
                            _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.IsDirty = True

                        Else
                            ' With no pending errors, the error button is disabled and the grid
                            ' starts clean.
                            Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                            _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.IsDirty = False
                        End If

                        ' ErrorData is cleared after the merge so that a later refresh does not
                        ' merge the same errors again.
                        _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.ErrorData = Nothing

                        ' The grid receives the table with the extra columns and the merged or
                        ' inserted error rows.
                        _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.RefreshGrid(summaryData)

                    End With

                    ' Applies the ReadOnly runtime permission set earlier, now that the grid holds
                    ' its new data.
                    .Project_DIRKPIPerformanceByTeamMemberSummaryGrid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    ' Both catches only record the failure on the configuration. The
                    ' ScreenDataException branch also passes along its message, parameter text and
                    ' user message.
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    ' Runs on success and on failure. The critical-error call is made whenever the
                    ' abort flag is set on the configuration at this point.
                    If _cfg.IsAbortAndClose Then
                        MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try

            End With

        End Sub

        ''' <summary>
        ''' Follows the same flow as the summary refresh, with two differences. The data-layer call
        ''' takes eleven filter arguments, adding the tab's KPI report status combo, and error rows
        ''' are matched by ProjectID instead of TeamRoleID.
        ''' </summary>
        Public Sub Refresh_Project_DIRKPIPerformanceByTeamMemberGrid()

            With _cfg.Fields

                Try

                    ' The report status value is read from the tab combo that
                    ' RefreshTabFilters_Project_DIRKPIPerformanceByTeamMemberTab fills.
                    Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem = _
                        DataLayer.Project_DIRKPIPerformanceByTeamMemberList.Get(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .TeamRoleIDFilterComboBox.SelectedValue, .HasNoParentProjectFilterCheckBox.IsChecked.Value, _
                                                                             .OfficeIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue, .JobTitleGroupIDFilterComboBox.SelectedValue, .Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue, .ParentUserGroupIDFilterComboBox.SelectedValue, .IsTeamMemberActiveFilterCheckBox.IsChecked.Value)
                    If Not Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem)

                    .Project_DIRKPIPerformanceByTeamMemberGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadOnly

                    ' The same bookkeeping columns are added below so that error rows' ItemArray
                    ' values fit this table.
                    Dim memberData As DataTable = Project_DIRKPIPerformanceByTeamMemberGrid_DATA.CacheItem.Data
                    With memberData

                        .Columns.Add(New Data.DataColumn(Fields.Project_DIRKPIPerformanceByTeamMemberGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        .Columns.Add(New Data.DataColumn(Fields.Project_DIRKPIPerformanceByTeamMemberGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        .Columns.Add(New Data.DataColumn(Fields.Project_DIRKPIPerformanceByTeamMemberGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        .Columns.Add(New Data.DataColumn(Fields.Project_DIRKPIPerformanceByTeamMemberGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        .Columns.Add(New Data.DataColumn(Fields.Project_DIRKPIPerformanceByTeamMemberGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        If _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberGrid.ErrorData IsNot Nothing Then

                            Dim skippedRows As New Generic.List(Of String)

                            For Each errorRow As Data.DataRow In _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberGrid.ErrorData.Rows

                                ' ProjectID is the match key here. An error row with a Nothing key
                                ' is inserted at the top instead of matched.
                                Dim ProjectID = errorRow.Field(Of Int32?)(Fields.Project_DIRKPIPerformanceByTeamMemberGrid_Columns.ProjectID.ColumnName)

                                If ProjectID.HasValue Then

                                    ' As in the summary grid, only equal non-null ProjectID values
                                    ' match.
                                    Dim newRow = (From row As Data.DataRow In .Rows
                                                  Where row.Field(Of Int32?)(Fields.Project_DIRKPIPerformanceByTeamMemberGrid_Columns.ProjectID.ColumnName) = ProjectID
                                                  Select row)

                                    If Not newRow.Any Then

                                        ' Missing rows are reported by ProjectID, with the error
                                        ' text taken from its first asterisk onward.
                                        Dim strErr = errorRow.Field(Of String)(Fields.Project_DIRKPIPerformanceByTeamMemberGrid_Columns.COLUMN_ERRORTEXT.ColumnName)

                                        skippedRows.Add(String.Format("{0}{1}{2}{3}{4}{5}{6}",
                                                                                     Fields.Project_DIRKPIPerformanceByTeamMemberGrid_Columns.ProjectID.ColumnName, ": ", ProjectID, ControlChars.CrLf, strErr.Substring(strErr.IndexOf(ChrW(42))), ControlChars.CrLf, ""))

                                    Else

                                        'edit existing row, update error flags
                                        .Rows(.Rows.IndexOf(newRow(0))).ItemArray = errorRow.ItemArray
                                    End If

                                Else
                                    ' Unkeyed error rows go in at index 0, ahead of the fetched
                                    ' rows.
                                    Dim newRow = .NewRow()
                                    newRow.ItemArray = errorRow.ItemArray
                                    .Rows.InsertAt(newRow, 0)
                                End If
                            Next

                            If skippedRows.Count > 0 Then
                                MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & ControlChars.CrLf & ControlChars.CrLf & "Rows affected:" & ControlChars.CrLf & ControlChars.CrLf & String.Join(ControlChars.CrLf, skippedRows.ToArray), showProcessingMessage:=False)
                            End If

                            ' The error button is enabled when at least one error row was merged
                            ' or inserted. With 2 error rows and 2 skipped, the counts are equal
                            ' and it is Disabled.
                            If _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberGrid.ErrorData.Rows.Count > skippedRows.Count Then
                                Fields.Project_DIRKPIPerformanceByTeamMemberGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Edit
                            Else
                                Fields.Project_DIRKPIPerformanceByTeamMemberGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                            End If

                            ' Dirty whenever ErrorData was present, matching the summary grid.
                            _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberGrid.IsDirty = True

                        Else
                            Fields.Project_DIRKPIPerformanceByTeamMemberGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                            _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberGrid.IsDirty = False
                        End If

                        ' Cleared so that the same errors are not merged on the next refresh.
                        _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberGrid.ErrorData = Nothing

                        _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberGrid.RefreshGrid(memberData)

                    End With

                    ' Applies the ReadOnly runtime permission after the grid has been reloaded.
                    .Project_DIRKPIPerformanceByTeamMemberGrid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    ' Same abort handling as the summary refresh: the critical-error call runs
                    ' whenever the abort flag is set.
                    If _cfg.IsAbortAndClose Then
                        MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try

            End With

        End Sub


#End Region

#Region " Filter Methods "

        ''' <summary>
        ''' Fills the filter panel combo boxes and sets the filter values. Unlike the other methods
        ''' it has no Try block, so a failed lookup throws its ScreenDataException to the caller.
        ''' Defaults and spawn values are applied only while _cfg.IsInitialised is False; later
        ''' calls only reload the combo lists.
        ''' </summary>
        Public Sub RefreshMainFilters()

            With _cfg.Fields

                ' Set to True while control values are written, and back to False near the end of
                ' the method.
                WFSV.IsSuppressEvents = True

                'Set Filter Defaults
                If Not _cfg.IsInitialised Then
                    ' The first-time defaults clear every filter. The check boxes set to False
                    ' here are replaced further down by True or by the spawn values.
                    .DateFromFilterDatePicker.Value = Nothing
                    .DateToFilterDatePicker.Value = Nothing
                    .TeamRoleIDFilterComboBox.SelectedValue = Nothing
                    .TeamMemberUIDFilterComboBox.SelectedValue = Nothing
                    .JobTitleGroupIDFilterComboBox.SelectedValue = Nothing
                    .ParentUserGroupIDFilterComboBox.SelectedValue = Nothing
                    .OfficeIDFilterComboBox.SelectedValue = Nothing
                    .WorkflowTypeIDFilterComboBox.SelectedValue = Nothing
                    .HasNoParentProjectFilterCheckBox.IsChecked = False
                    .IsTeamMemberActiveFilterCheckBox.IsChecked = False
                End If

                'Set Filter Spawn Parameters
                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' When the screen was opened with spawn values, they override the cleared
                    ' defaults.
                    .DateFromFilterDatePicker.Value = _cfg.SpawnParameters.DateFrom
                End If

                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    .DateToFilterDatePicker.Value = _cfg.SpawnParameters.DateTo
                End If

                ' Each lookup is loaded, checked and bound in turn, so the first failure stops the
                ' method and leaves later combos unbound.
                FILTER_PANEL_DATA.TeamRoleID_CACHEITEM = DataLayer.TeamRole.Get(Nothing, True, False)
                If Not FILTER_PANEL_DATA.TeamRoleID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.TeamRoleID_CACHEITEM, False, False)
                .TeamRoleIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TeamRoleID_CACHEITEM.Data, TeamRole.Fields.TEAMROLEID, TeamRole.Fields.TEAMROLENAME)

                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' Applied after Initialize so that the spawned TeamRoleID is selected from the
                    ' list just loaded.
                    .TeamRoleIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.TeamRoleID
                End If


                ' DBUser_SimpleList supplies the team member list, bound by DBUSERID and
                ' DISPLAYNAME.
                FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, False)
                If Not FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM, False, False)
                .TeamMemberUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUSERID, DBUser_SimpleList.Fields.DISPLAYNAME)

                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' Each spawned combo value, like this one, is set only after that combo's list
                    ' has been initialised.
                    .TeamMemberUIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.TeamMemberUID
                End If


                FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM = DataLayer.JobTitleGroup.Get()
                If Not FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM, False, False)
                .JobTitleGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.JobTitleGroup.Fields.JOBTITLEGROUPID, TELRAREL.Common.DAL.Silos.JobTitleGroup.Fields.JOBTITLEGROUPNAME)

                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    .JobTitleGroupIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.JobTitleGroupID
                End If

                ' The parent user group combo has no spawn value, so on first load it keeps the
                ' cleared default.
                FILTER_PANEL_DATA.ParentUserGroupID_CACHEITEM = DataLayer.ParentUserGroup.Get()
                If Not FILTER_PANEL_DATA.ParentUserGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ParentUserGroupID_CACHEITEM, False, False)
                .ParentUserGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ParentUserGroupID_CACHEITEM.Data, ParentUserGroup.Fields.PARENTUSERGROUPID, ParentUserGroup.Fields.PARENTUSERGROUPNAME)

                FILTER_PANEL_DATA.OfficeID_CACHEITEM = DataLayer.Office_SimpleList.Get(Nothing)
                If Not FILTER_PANEL_DATA.OfficeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.OfficeID_CACHEITEM, False, False)
                .OfficeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OfficeID_CACHEITEM.Data, Office_SimpleList.Fields.OFFICEID, Office_SimpleList.Fields.OFFICENAME)

                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    .OfficeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.OfficeID
                End If


                FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM = DataLayer.WorkflowType.Get(Nothing, Nothing)
                If Not FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM, False, False)
                .WorkflowTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM.Data, WorkflowType.Fields.WORKFLOWTYPEID, WorkflowType.Fields.WORKFLOWTYPENAME)

                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    .WorkflowTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.WorkflowTypeID
                End If


                ' On first load this check box ends up True when no spawn values were passed, and
                ' the spawned HasNoParentProject otherwise. The two lines are mutually exclusive.
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .HasNoParentProjectFilterCheckBox.IsChecked = True
                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .HasNoParentProjectFilterCheckBox.IsChecked = _cfg.SpawnParameters.HasNoParentProject


                ' Same rule for the active-team-member check box, using the spawned
                ' IsTeamMemberActive.
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsTeamMemberActiveFilterCheckBox.IsChecked = True
                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .IsTeamMemberActiveFilterCheckBox.IsChecked = _cfg.SpawnParameters.IsTeamMemberActive

                ' Reset before the validity check, so the button permission change below is made
                ' with the flag off.
                WFSV.IsSuppressEvents = False

                ' The filter button is enabled only when both dates pass Filters_IsValid. For
                ' example, on a first load without spawn values both dates were cleared to
                ' Nothing, so the button is disabled.
                If _cfg.DataBinder.Filters_IsValid = True Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If


            End With

        End Sub

        ''' <summary>
        ''' Loads the KPI report status list into the tab's combo, which the member grid refresh
        ''' reads as a filter. The fetch and its success check happen before WFSV.IsSuppressEvents
        ''' is set, so a failed load throws before the flag changes. Failures go through the same
        ''' abort path as the grid refreshes.
        ''' </summary>
        Public Sub RefreshTabFilters_Project_DIRKPIPerformanceByTeamMemberTab()

            Try
                With _cfg.Fields

                    TAB_PROJECT_DIRKPIPERFORMANCEBYTEAMMEMBER_FILTER_DATA.RoleKPIReportStatusID_CACHEITEM = DataLayer.KPIReportStatus.Get()
                    If Not TAB_PROJECT_DIRKPIPERFORMANCEBYTEAMMEMBER_FILTER_DATA.RoleKPIReportStatusID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_PROJECT_DIRKPIPERFORMANCEBYTEAMMEMBER_FILTER_DATA.RoleKPIReportStatusID_CACHEITEM)

                    WFSV.IsSuppressEvents = True
                    .Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox.Initialize(
                TAB_PROJECT_DIRKPIPERFORMANCEBYTEAMMEMBER_FILTER_DATA.RoleKPIReportStatusID_CACHEITEM.Data, KPIReportStatus.Fields.KPIREPORTSTATUSID, KPIReportStatus.Fields.KPIREPORTSTATUSNAME)
                    WFSV.IsSuppressEvents = False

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

#Region " Validation Methods "


        ''' <summary>
        ''' Both dates are required, and each must lie within its own picker's MinValue and
        ''' MaxValue. For example, an empty DateTo returns False at the second check, whatever
        ''' DateFrom holds.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            With _cfg.Fields

                If Not .DateFromFilterDatePicker.Value.HasValue Then Return False
                If Not .DateToFilterDatePicker.Value.HasValue Then Return False

                ' Bounds are compared per picker, so DateFrom and DateTo are each held to their
                ' own range.
                If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value.Value < .DateFromFilterDatePicker.MinValue Then Return False
                If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value.Value > .DateFromFilterDatePicker.MaxValue Then Return False

                If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value.Value < .DateToFilterDatePicker.MinValue Then Return False
                If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value.Value > .DateToFilterDatePicker.MaxValue Then Return False

            End With

            Return True

        End Function


        ''' <summary>
        ''' Always returns True, because the With block contains no checks.
        ''' </summary>
        Public Function Project_DIRKPIPerformanceByTeamMemberTabFilters_IsValid() As Boolean

            With _cfg.Fields

            End With

            Return True

        End Function

#End Region


    End Class

End Namespace
