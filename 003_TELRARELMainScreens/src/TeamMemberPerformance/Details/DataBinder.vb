' Fills the filters and grids of the team member performance details screen. The filter methods
' load, reset and default the controls on the Fields object held by the Configuration, and every
' grid refresh reads the team member and date pickers that RefreshMainFilters loads. Each grid
' refresh fetches rows from RENNONOR.DataLayer into its own *_DATA.CacheItem holder, adds five
' bookkeeping columns, folds back any rows still held in the grid's ErrorData, clears ErrorData
' and rebinds the grid. Failures inside a Try become an abort-and-close request on the
' Configuration, and a set abort flag ends in MainForm.ScreenCriticalError. The validator
' functions decide whether the filter button is shown.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Controls.Base
Imports TELRAREL.Common.Helpers

Namespace TeamMemberPerformance.Details

    ''' <summary>
    ''' Keeps no data of its own beyond the configuration reference; fetched rows live in the shared
    ''' *_DATA holders and filter state lives in the Fields controls, so every method works on that
    ''' shared state.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' Source of the Fields controls, the initialisation flags, the spawn parameters and the
        ''' abort-and-close state that every method here reads or sets.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' Only stores the configuration; no data layer call happens until one of the Refresh
        ''' methods runs.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Rebuilds the efficiency by team member grid from the team member and date filters plus
        ''' this tab's active-member flag. The steps run in a fixed order: fetch, reject a failed
        ''' result, add bookkeeping columns, fold in error rows, clear ErrorData, rebind, then apply
        ''' permissions. Any exception, including the ScreenDataException raised for a failed fetch,
        ''' is caught here and turned into an abort request instead of reaching the caller.
        ''' </summary>
        Public Sub Refresh_ProjectEfficiency_ByTeamMemberGrid()

            ' Fields is read once per call, so every control and filter value below comes from the
            ' same instance.
            Dim f As Fields = _cfg.Fields

            Try

                ' Only the team member, the two dates and the active-member flag come from the
                ' screen; every other argument is a fixed Nothing or False. The returned cache
                ' item replaces whatever the holder had before the success check runs.
                ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.Get(False,
                                                                        Nothing,
                                                                        Nothing,
                                                                        Nothing,
                                                                        Nothing,
                                                                        Nothing,
                                                                        f.TeamMemberUIDFilterComboBox.SelectedValue,
                                                                        f.DateFromFilterDatePicker.Value,
                                                                        f.DateToFilterDatePicker.Value,
                                                                        False,
                                                                        f.ProjectEfficiency_ByTeamMember_IsTeamMemberActiveFilter)

                ' A failed fetch is raised as a ScreenDataException carrying the cache item, which
                ' the first Catch below unpacks; nothing after this line runs, so the grid is not
                ' rebound and ErrorData is not cleared.
                If Not ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem, False)

                ' Set only after a successful fetch; it takes effect when ApplyPermissionType runs
                ' at the end of the method.
                f.ProjectEfficiency_ByTeamMemberGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                ' Add screen specific columns to the datatable
                With ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem.Data
                    ' These columns must exist before error rows are merged, because those rows
                    ' are copied in by ItemArray position and DataRow.ItemArray rejects more
                    ' values than the table has columns. Rows already fetched take each column's
                    ' DefaultValue, so they start valid, not deleted, unchanged and unflagged.
                    .Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(System.Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    ' Empty text is the default, so fetched rows hold "" rather than DBNull in the
                    ' error text column.
                    .Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(System.String)) With {.DefaultValue = ""})
                End With

                ' Reinstate any error rows that are still active
                If f.ProjectEfficiency_ByTeamMemberGrid.ErrorData IsNot Nothing Then
                    ' Gathers one message per keyed error row whose key is absent from the fresh
                    ' data; its count also decides the error button state below.
                    Dim errors As New List(Of String)

                    For Each row As DataRow In f.ProjectEfficiency_ByTeamMemberGrid.ErrorData.Rows
                        ' Field(Of Integer?) returns Nothing for DBNull, so a row with no
                        ' TeamMemberUID takes the new-row branch instead of a lookup.
                        Dim rowID As Integer? = row.Field(Of Integer?)(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.TeamMemberUID.ColumnName)

                        If rowID.HasValue Then
                            ' Update
                            Dim target = From data In ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem.Data.Rows Let row2 = data Where row2.Field(Of Integer?)(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.TeamMemberUID.ColumnName) = rowID Select row2

                            ' The query keeps fetched rows whose key equals rowID; a fetched row
                            ' with a null key gives a null comparison, which Where treats as no
                            ' match. No match means the key is absent from the fresh result under
                            ' the current filters, so the row is reported instead of shown.
                            If Not target.Any Then
                                ' Add to error collection
                                Dim err As String = row.Field(Of String)(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Each message is the key column name, the key, and the error text
                                ' from its first '*' onward, each part ending in a line break. For
                                ' example key 42 with text "Save failed *Value required" gives
                                ' "<column name>: 42", a break, then "*Value required". The text
                                ' must contain '*' and not be Nothing: otherwise Substring throws
                                ' and the general Catch turns that into an abort.
                                errors.Add($"{Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.TeamMemberUID.ColumnName}: {rowID}{vbCrLf}{err.Substring(err.IndexOf("*"c)) & vbCrLf}")
                            Else
                                ' target(0) takes the first match, so if the fresh data repeats a
                                ' key only the earliest row is overwritten; the deferred query is
                                ' evaluated again here after Any above.
                                Dim rowIndex As Integer = ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem.Data.Rows.IndexOf(target(0))
                                ' Overwriting the whole ItemArray replaces the fetched values for
                                ' that key with the ErrorData values, error flag and error text
                                ' included, while the row keeps its place in the table.
                                ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem.Data.Rows(rowIndex).ItemArray = row.ItemArray
                            End If
                        Else
                            ' New row
                            Dim newRow As DataRow = ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem.Data.NewRow()
                            ' NewRow gives a detached row with the fresh table's schema; all its
                            ' values come from the error row.
                            newRow.ItemArray = row.ItemArray
                            ' Each new row goes to index 0, so several of them end up in reverse
                            ' order: error rows A then B leave B at index 0 and A at index 1,
                            ' above all fetched rows.
                            ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem.Data.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    ' One message box lists every unmatched row at once after the loop, rather
                    ' than one box per row.
                    If errors.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errors.ToArray)}", False)
                    End If

                    ' Rows not counted in errors were merged or inserted, so the button column
                    ' stays Disabled while any remain. For example 3 error rows with 1 unmatched
                    ' gives 3 > 1 and Disabled; 2 rows both unmatched gives 2 > 2 false and
                    ' Hidden. The column is reached through the Fields type, not the instance f.
                    If f.ProjectEfficiency_ByTeamMemberGrid.ErrorData.Rows.Count > errors.Count Then
                        ' At least one error is still relevant
                        Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    Else
                        Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    f.ProjectEfficiency_ByTeamMemberGrid.IsDirty = True ' Pass it back into the datasource for the grid dirty check (it compares ErrorData versus Data)
                Else
                    ' With no error data the error button column is hidden and the grid is marked
                    ' not dirty, matching freshly fetched rows.
                    Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    f.ProjectEfficiency_ByTeamMemberGrid.IsDirty = False
                End If

                ' Cleared after the merge so a later refresh does not reinstate the same rows; it
                ' must stay after the Rows.Count test above, which still reads ErrorData.
                f.ProjectEfficiency_ByTeamMemberGrid.ErrorData = Nothing
                ' The grid is bound to the merged table, which now holds any reinstated and
                ' inserted rows.
                f.ProjectEfficiency_ByTeamMemberGrid.RefreshGrid(ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem.Data, Nothing)
                ' Applied after rebinding, so the Enabled runtime permission set after the fetch
                ' takes effect on the refreshed grid.
                f.ProjectEfficiency_ByTeamMemberGrid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own parameter text and user message, which are
                ' passed on with the exception so the abort report can show them.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other failure, such as a data layer, row copy or Substring exception, is
                ' recorded with the exception alone.
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Tests the configuration's abort flag rather than whether this call failed, so a
                ' flag already set by another method also leads to ScreenCriticalError here.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Runs the same fetch, merge and rebind sequence for the timesheet KPI summary grid, keyed
        ''' by TeamMemberUID. It reads only the main filters, so no tab filter refresh has to come
        ''' before it.
        ''' </summary>
        Public Sub Refresh_TimesheetKPI_SummaryGrid()

            Dim f As Fields = _cfg.Fields

            Try

                ' Here the dates come first and the team member last, with the three middle
                ' arguments fixed to Nothing; argument order differs between data layer lists, so
                ' a call cannot be copied between methods unchanged.
                TimesheetKPI_SummaryGrid_DATA.CacheItem = RENNONOR.DataLayer.TimesheetKPI_SummaryList.Get(f.DateFromFilterDatePicker.Value,
                                                                        f.DateToFilterDatePicker.Value,
                                                                        Nothing,
                                                                        Nothing,
                                                                        Nothing,
                                                                        f.TeamMemberUIDFilterComboBox.SelectedValue)

                ' On failure ErrorData is left as it was, because the clearing step near the end
                ' is skipped, so the same error rows are still there for the next refresh.
                If Not TimesheetKPI_SummaryGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(TimesheetKPI_SummaryGrid_DATA.CacheItem, False)

                f.TimesheetKPI_SummaryGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                ' Add screen specific columns to the datatable
                With TimesheetKPI_SummaryGrid_DATA.CacheItem.Data
                    ' Same five columns and defaults as the other grids: every fetched row starts
                    ' valid, not deleted, unchanged and unflagged.
                    .Columns.Add(New DataColumn(Fields.TimesheetKPI_SummaryGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(System.Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.TimesheetKPI_SummaryGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.TimesheetKPI_SummaryGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.TimesheetKPI_SummaryGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.TimesheetKPI_SummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(System.String)) With {.DefaultValue = ""})
                End With

                ' Reinstate any error rows that are still active
                If f.TimesheetKPI_SummaryGrid.ErrorData IsNot Nothing Then
                    ' Created per call, so messages never carry over from an earlier refresh.
                    Dim errors As New List(Of String)

                    For Each row As DataRow In f.TimesheetKPI_SummaryGrid.ErrorData.Rows

                        ' With duplicate TeamMemberUID values in the fresh data, only the first
                        ' matching row receives this error row's values.
                        Dim rowID As Integer? = row.Field(Of Integer?)(Fields.TimesheetKPI_SummaryGrid_Columns.TeamMemberUID.ColumnName)

                        If rowID.HasValue Then
                            ' Update
                            Dim target = From data In TimesheetKPI_SummaryGrid_DATA.CacheItem.Data.Rows Let row2 = data Where row2.Field(Of Integer?)(Fields.TimesheetKPI_SummaryGrid_Columns.TeamMemberUID.ColumnName) = rowID Select row2

                            ' An unmatched keyed row is neither re-added nor kept; once ErrorData
                            ' is cleared it survives only as text in the message box.
                            If Not target.Any Then
                                ' Add to error collection
                                Dim err As String = row.Field(Of String)(Fields.TimesheetKPI_SummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Same message format as the other grids, labelled with the
                                ' TeamMemberUID column name.
                                errors.Add($"{Fields.TimesheetKPI_SummaryGrid_Columns.TeamMemberUID.ColumnName}: {rowID}{vbCrLf}{err.Substring(err.IndexOf("*"c)) & vbCrLf}")
                            Else
                                Dim rowIndex As Integer = TimesheetKPI_SummaryGrid_DATA.CacheItem.Data.Rows.IndexOf(target(0))
                                ' Copies every column, COLUMN_HASCHANGED and COLUMN_ERRORFLAG
                                ' included, exactly as stored in the error row.
                                TimesheetKPI_SummaryGrid_DATA.CacheItem.Data.Rows(rowIndex).ItemArray = row.ItemArray
                            End If
                        Else
                            ' New row
                            Dim newRow As DataRow = TimesheetKPI_SummaryGrid_DATA.CacheItem.Data.NewRow()
                            newRow.ItemArray = row.ItemArray
                            ' Unkeyed rows are always kept, and each one always counts toward the
                            ' error button staying visible.
                            TimesheetKPI_SummaryGrid_DATA.CacheItem.Data.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    If errors.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errors.ToArray)}", False)
                    End If

                    ' Compares all ErrorData rows with the unmatched keyed ones only, so unkeyed
                    ' rows always tip the result toward Disabled.
                    If f.TimesheetKPI_SummaryGrid.ErrorData.Rows.Count > errors.Count Then
                        ' At least one error is still relevant
                        Fields.TimesheetKPI_SummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    Else
                        Fields.TimesheetKPI_SummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    f.TimesheetKPI_SummaryGrid.IsDirty = True ' Pass it back into the datasource for the grid dirty check (it compares ErrorData versus Data)
                Else
                    Fields.TimesheetKPI_SummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    ' With no pending errors the grid is marked not dirty.
                    f.TimesheetKPI_SummaryGrid.IsDirty = False
                End If

                ' Cleared on the error and no-error paths alike, before rebinding.
                f.TimesheetKPI_SummaryGrid.ErrorData = Nothing
                f.TimesheetKPI_SummaryGrid.RefreshGrid(TimesheetKPI_SummaryGrid_DATA.CacheItem.Data, Nothing)
                f.TimesheetKPI_SummaryGrid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Refreshes the project efficiency grid, the only grid here that also reads the client,
        ''' project and team role tab filters. Its rows are keyed by ProjectEfficiencyID rather than
        ''' TeamMemberUID.
        ''' </summary>
        Public Sub Refresh_ProjectEfficiencyGrid()

            Dim f As Fields = _cfg.Fields

            Try

                ' All six arguments come from the screen; a combo box with no selection passes its
                ' SelectedValue of Nothing, which the data layer receives as is.
                ProjectEfficiencyGrid_DATA.CacheItem = RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.Get(f.DateFromFilterDatePicker.Value,
                                                                        f.DateToFilterDatePicker.Value,
                                                                        f.ProjectEfficiency_ClientIDFilterComboBox.SelectedValue,
                                                                        f.ProjectEfficiency_ProjectIDFilterComboBox.SelectedValue,
                                                                        f.TeamMemberUIDFilterComboBox.SelectedValue,
                                                                        f.ProjectEfficiency_TeamRoleIDFilterComboBox.SelectedValue)

                ' A ScreenDataException here skips the rebinding and the ErrorData clearing below.
                If Not ProjectEfficiencyGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ProjectEfficiencyGrid_DATA.CacheItem, False)

                ' Enabled only once data has arrived; applied together with the grid permissions
                ' at the end.
                f.ProjectEfficiencyGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                ' Add screen specific columns to the datatable
                With ProjectEfficiencyGrid_DATA.CacheItem.Data
                    .Columns.Add(New DataColumn(Fields.ProjectEfficiencyGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(System.Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.ProjectEfficiencyGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectEfficiencyGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectEfficiencyGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectEfficiencyGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(System.String)) With {.DefaultValue = ""})
                End With

                ' Reinstate any error rows that are still active
                If f.ProjectEfficiencyGrid.ErrorData IsNot Nothing Then
                    Dim errors As New List(Of String)

                    For Each row As DataRow In f.ProjectEfficiencyGrid.ErrorData.Rows
                        ' Keyed by ProjectEfficiencyID; an error row without one is inserted as a
                        ' new row at the top.
                        Dim rowID As Integer? = row.Field(Of Integer?)(Fields.ProjectEfficiencyGrid_Columns.ProjectEfficiencyID.ColumnName)

                        If rowID.HasValue Then
                            ' Update
                            Dim target = From data In ProjectEfficiencyGrid_DATA.CacheItem.Data.Rows Let row2 = data Where row2.Field(Of Integer?)(Fields.ProjectEfficiencyGrid_Columns.ProjectEfficiencyID.ColumnName) = rowID Select row2

                            ' A row whose ProjectEfficiencyID is excluded by the current client,
                            ' project, role or date filters is also reported as missing, not only
                            ' one removed from the data.
                            If Not target.Any Then
                                ' Add to error collection
                                Dim err As String = row.Field(Of String)(Fields.ProjectEfficiencyGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' The message is labelled with the ProjectEfficiencyID column name
                                ' and the key.
                                errors.Add($"{Fields.ProjectEfficiencyGrid_Columns.ProjectEfficiencyID.ColumnName}: {rowID}{vbCrLf}{err.Substring(err.IndexOf("*"c)) & vbCrLf}")
                            Else
                                Dim rowIndex As Integer = ProjectEfficiencyGrid_DATA.CacheItem.Data.Rows.IndexOf(target(0))
                                ProjectEfficiencyGrid_DATA.CacheItem.Data.Rows(rowIndex).ItemArray = row.ItemArray
                            End If
                        Else
                            ' New row
                            Dim newRow As DataRow = ProjectEfficiencyGrid_DATA.CacheItem.Data.NewRow()
                            newRow.ItemArray = row.ItemArray
                            ProjectEfficiencyGrid_DATA.CacheItem.Data.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    If errors.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errors.ToArray)}", False)
                    End If

                    If f.ProjectEfficiencyGrid.ErrorData.Rows.Count > errors.Count Then
                        ' At least one error is still relevant
                        Fields.ProjectEfficiencyGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    Else
                        Fields.ProjectEfficiencyGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    ' Set even when every error row was unmatched and dropped, since the only test
                    ' is that ErrorData existed.
                    f.ProjectEfficiencyGrid.IsDirty = True
                Else
                    Fields.ProjectEfficiencyGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    f.ProjectEfficiencyGrid.IsDirty = False
                End If

                f.ProjectEfficiencyGrid.ErrorData = Nothing
                f.ProjectEfficiencyGrid.RefreshGrid(ProjectEfficiencyGrid_DATA.CacheItem.Data, Nothing)
                f.ProjectEfficiencyGrid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Refreshes the Project_DIRKPIPerformanceByTeamMemberSummary grid with the same sequence
        ''' as the other grids, keyed by TeamMemberUID and filtered only by the main filters.
        ''' </summary>
        Public Sub Refresh_Project_DIRKPIPerformanceByTeamMemberSummaryGrid()

            Dim f As Fields = _cfg.Fields

            Try

                ' Of ten arguments only the two dates and the team member come from the screen;
                ' the rest are fixed Nothing or False values.
                Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem = RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.Get(f.DateFromFilterDatePicker.Value,
                                                                        f.DateToFilterDatePicker.Value,
                                                                        Nothing,
                                                                        False,
                                                                        Nothing,
                                                                        Nothing,
                                                                        Nothing,
                                                                        f.TeamMemberUIDFilterComboBox.SelectedValue,
                                                                        Nothing,
                                                                        False)

                If Not Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem, False)

                ' Enabled runtime permission is set only on the success path, after the fetch
                ' check above.
                f.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                ' Add screen specific columns to the datatable
                With Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem.Data
                    .Columns.Add(New DataColumn(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(System.Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(System.String)) With {.DefaultValue = ""})
                End With

                ' Reinstate any error rows that are still active
                If f.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.ErrorData IsNot Nothing Then
                    Dim errors As New List(Of String)

                    For Each row As DataRow In f.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.ErrorData.Rows
                        ' An error row with no TeamMemberUID cannot be matched and is inserted at
                        ' the top as a new row.
                        Dim rowID As Integer? = row.Field(Of Integer?)(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.TeamMemberUID.ColumnName)

                        If rowID.HasValue Then
                            ' Update
                            Dim target = From data In Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem.Data.Rows Let row2 = data Where row2.Field(Of Integer?)(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.TeamMemberUID.ColumnName) = rowID Select row2

                            If Not target.Any Then
                                ' Add to error collection
                                Dim err As String = row.Field(Of String)(Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                errors.Add($"{Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.TeamMemberUID.ColumnName}: {rowID}{vbCrLf}{err.Substring(err.IndexOf("*"c)) & vbCrLf}")
                            Else
                                Dim rowIndex As Integer = Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem.Data.Rows.IndexOf(target(0))
                                Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem.Data.Rows(rowIndex).ItemArray = row.ItemArray
                            End If
                        Else
                            ' New row
                            Dim newRow As DataRow = Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem.Data.NewRow()
                            newRow.ItemArray = row.ItemArray
                            Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem.Data.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    If errors.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errors.ToArray)}", False)
                    End If

                    ' Keyed rows that matched and all unkeyed rows count as still relevant; only
                    ' rows listed in the message box do not.
                    If f.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.ErrorData.Rows.Count > errors.Count Then
                        ' At least one error is still relevant
                        Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    Else
                        Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    f.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.IsDirty = True ' Pass it back into the datasource for the grid dirty check (it compares ErrorData versus Data)
                Else
                    Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    f.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.IsDirty = False
                End If

                ' Cleared on both branches, so ErrorData never outlives one successful refresh.
                f.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.ErrorData = Nothing
                f.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.RefreshGrid(Project_DIRKPIPerformanceByTeamMemberSummaryGrid_DATA.CacheItem.Data, Nothing)
                f.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Refreshes the project quality by team member grid with the same sequence, keyed by
        ''' TeamMemberUID.
        ''' </summary>
        Public Sub Refresh_ProjectQuality_ByTeamMemberGrid()

            Dim f As Fields = _cfg.Fields

            Try

                ' The team member is the third argument and the dates the last two; positions one,
                ' two and four are fixed to Nothing.
                ProjectQuality_ByTeamMemberGrid_DATA.CacheItem = RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.Get(Nothing,
                                                                        Nothing,
                                                                        f.TeamMemberUIDFilterComboBox.SelectedValue,
                                                                        Nothing,
                                                                        f.DateFromFilterDatePicker.Value,
                                                                        f.DateToFilterDatePicker.Value)

                If Not ProjectQuality_ByTeamMemberGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ProjectQuality_ByTeamMemberGrid_DATA.CacheItem, False)

                ' Set before the columns are added and before any error rows are merged.
                f.ProjectQuality_ByTeamMemberGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                ' Add screen specific columns to the datatable
                With ProjectQuality_ByTeamMemberGrid_DATA.CacheItem.Data
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(System.Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(System.String)) With {.DefaultValue = ""})
                End With

                ' Reinstate any error rows that are still active
                If f.ProjectQuality_ByTeamMemberGrid.ErrorData IsNot Nothing Then
                    Dim errors As New List(Of String)

                    For Each row As DataRow In f.ProjectQuality_ByTeamMemberGrid.ErrorData.Rows
                        ' Field(Of Integer?) gives Nothing for a DBNull key, which routes the row
                        ' to the new-row branch.
                        Dim rowID As Integer? = row.Field(Of Integer?)(Fields.ProjectQuality_ByTeamMemberGrid_Columns.TeamMemberUID.ColumnName)

                        If rowID.HasValue Then
                            ' Update
                            Dim target = From data In ProjectQuality_ByTeamMemberGrid_DATA.CacheItem.Data.Rows Let row2 = data Where row2.Field(Of Integer?)(Fields.ProjectQuality_ByTeamMemberGrid_Columns.TeamMemberUID.ColumnName) = rowID Select row2

                            If Not target.Any Then
                                ' Add to error collection
                                Dim err As String = row.Field(Of String)(Fields.ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                errors.Add($"{Fields.ProjectQuality_ByTeamMemberGrid_Columns.TeamMemberUID.ColumnName}: {rowID}{vbCrLf}{err.Substring(err.IndexOf("*"c)) & vbCrLf}")
                            Else
                                Dim rowIndex As Integer = ProjectQuality_ByTeamMemberGrid_DATA.CacheItem.Data.Rows.IndexOf(target(0))
                                ProjectQuality_ByTeamMemberGrid_DATA.CacheItem.Data.Rows(rowIndex).ItemArray = row.ItemArray
                            End If
                        Else
                            ' New row
                            Dim newRow As DataRow = ProjectQuality_ByTeamMemberGrid_DATA.CacheItem.Data.NewRow()
                            newRow.ItemArray = row.ItemArray
                            ' Inserting at index 0 does not disturb later lookups, because
                            ' matching is by key value, not by position.
                            ProjectQuality_ByTeamMemberGrid_DATA.CacheItem.Data.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    If errors.Count > 0 Then
                        ' Shown before RefreshGrid runs below.
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errors.ToArray)}", False)
                    End If

                    If f.ProjectQuality_ByTeamMemberGrid.ErrorData.Rows.Count > errors.Count Then
                        ' At least one error is still relevant
                        Fields.ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    Else
                        Fields.ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    f.ProjectQuality_ByTeamMemberGrid.IsDirty = True ' Pass it back into the datasource for the grid dirty check (it compares ErrorData versus Data)
                Else
                    Fields.ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    f.ProjectQuality_ByTeamMemberGrid.IsDirty = False
                End If

                ' After this the rows reported in the message box can no longer be recovered from
                ' the grid.
                f.ProjectQuality_ByTeamMemberGrid.ErrorData = Nothing
                f.ProjectQuality_ByTeamMemberGrid.RefreshGrid(ProjectQuality_ByTeamMemberGrid_DATA.CacheItem.Data, Nothing)
                f.ProjectQuality_ByTeamMemberGrid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Refreshes the project quality by team member role grid. Error rows are still matched on
        ''' TeamMemberUID alone, so if the fresh data holds several rows for one team member, only
        ''' the first of them receives an error row's values.
        ''' </summary>
        Public Sub Refresh_ProjectQuality_ByTeamMemberRoleGrid()

            Dim f As Fields = _cfg.Fields

            Try

                ' Seven arguments; only the team member and the two dates come from the screen.
                ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem = RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.Get(Nothing,
                                                                        Nothing,
                                                                        f.TeamMemberUIDFilterComboBox.SelectedValue,
                                                                        Nothing,
                                                                        Nothing,
                                                                        f.DateFromFilterDatePicker.Value,
                                                                        f.DateToFilterDatePicker.Value)

                If Not ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem, False)

                ' Enabled only after the Success check passes.
                f.ProjectQuality_ByTeamMemberRoleGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                ' Add screen specific columns to the datatable
                With ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem.Data
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(System.Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(System.String)) With {.DefaultValue = ""})
                End With

                ' Reinstate any error rows that are still active
                If f.ProjectQuality_ByTeamMemberRoleGrid.ErrorData IsNot Nothing Then
                    Dim errors As New List(Of String)

                    For Each row As DataRow In f.ProjectQuality_ByTeamMemberRoleGrid.ErrorData.Rows
                        ' The key is TeamMemberUID here too, not a role identifier.
                        Dim rowID As Integer? = row.Field(Of Integer?)(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.TeamMemberUID.ColumnName)

                        If rowID.HasValue Then
                            ' Update
                            Dim target = From data In ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem.Data.Rows Let row2 = data Where row2.Field(Of Integer?)(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.TeamMemberUID.ColumnName) = rowID Select row2

                            If Not target.Any Then
                                ' Add to error collection
                                Dim err As String = row.Field(Of String)(Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                errors.Add($"{Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.TeamMemberUID.ColumnName}: {rowID}{vbCrLf}{err.Substring(err.IndexOf("*"c)) & vbCrLf}")
                            Else
                                ' IndexOf finds the matched row's current position, which has
                                ' shifted down by one for each new error row already inserted at
                                ' index 0 earlier in the loop.
                                Dim rowIndex As Integer = ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem.Data.Rows.IndexOf(target(0))
                                ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem.Data.Rows(rowIndex).ItemArray = row.ItemArray
                            End If
                        Else
                            ' New row
                            Dim newRow As DataRow = ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem.Data.NewRow()
                            newRow.ItemArray = row.ItemArray
                            ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem.Data.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    If errors.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errors.ToArray)}", False)
                    End If

                    If f.ProjectQuality_ByTeamMemberRoleGrid.ErrorData.Rows.Count > errors.Count Then
                        ' At least one error is still relevant
                        Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    Else
                        Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    f.ProjectQuality_ByTeamMemberRoleGrid.IsDirty = True ' Pass it back into the datasource for the grid dirty check (it compares ErrorData versus Data)
                Else
                    Fields.ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    f.ProjectQuality_ByTeamMemberRoleGrid.IsDirty = False
                End If

                ' Cleared even when unmatched rows were only reported, so those rows are gone from
                ' the grid after this refresh.
                f.ProjectQuality_ByTeamMemberRoleGrid.ErrorData = Nothing
                f.ProjectQuality_ByTeamMemberRoleGrid.RefreshGrid(ProjectQuality_ByTeamMemberRoleGrid_DATA.CacheItem.Data, Nothing)
                f.ProjectQuality_ByTeamMemberRoleGrid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Refreshes the project quality report grid, the only grid here that also reads the report
        ''' tab's team role filter; its rows are keyed by ProjectQualityID.
        ''' </summary>
        Public Sub Refresh_ProjectQuality_ReportGrid()

            Dim f As Fields = _cfg.Fields

            Try

                ' The team member and report team role are arguments three and four and the dates
                ' the last two; a team role left unselected passes Nothing.
                ProjectQuality_ReportGrid_DATA.CacheItem = RENNONOR.DataLayer.ProjectQuality_ReportList.Get(Nothing,
                                                                        Nothing,
                                                                        f.TeamMemberUIDFilterComboBox.SelectedValue,
                                                                        f.ProjectQuality_Report_TeamRoleIDFilterComboBox.SelectedValue,
                                                                        Nothing,
                                                                        Nothing,
                                                                        f.DateFromFilterDatePicker.Value,
                                                                        f.DateToFilterDatePicker.Value)

                If Not ProjectQuality_ReportGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ProjectQuality_ReportGrid_DATA.CacheItem, False)

                ' Enabled after a successful fetch, as in the other grids.
                f.ProjectQuality_ReportGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                ' Add screen specific columns to the datatable
                With ProjectQuality_ReportGrid_DATA.CacheItem.Data
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(System.Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ReportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(System.String)) With {.DefaultValue = ""})
                End With

                ' Reinstate any error rows that are still active
                If f.ProjectQuality_ReportGrid.ErrorData IsNot Nothing Then
                    Dim errors As New List(Of String)

                    For Each row As DataRow In f.ProjectQuality_ReportGrid.ErrorData.Rows
                        ' Keyed by ProjectQualityID, so each keyed error row maps back to at most
                        ' the first fetched row with that ID.
                        Dim rowID As Integer? = row.Field(Of Integer?)(Fields.ProjectQuality_ReportGrid_Columns.ProjectQualityID.ColumnName)

                        If rowID.HasValue Then
                            ' Update
                            Dim target = From data In ProjectQuality_ReportGrid_DATA.CacheItem.Data.Rows Let row2 = data Where row2.Field(Of Integer?)(Fields.ProjectQuality_ReportGrid_Columns.ProjectQualityID.ColumnName) = rowID Select row2

                            ' A changed team role or date filter can also exclude a keyed row,
                            ' which is then reported as missing.
                            If Not target.Any Then
                                ' Add to error collection
                                Dim err As String = row.Field(Of String)(Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                errors.Add($"{Fields.ProjectQuality_ReportGrid_Columns.ProjectQualityID.ColumnName}: {rowID}{vbCrLf}{err.Substring(err.IndexOf("*"c)) & vbCrLf}")
                            Else
                                Dim rowIndex As Integer = ProjectQuality_ReportGrid_DATA.CacheItem.Data.Rows.IndexOf(target(0))
                                ProjectQuality_ReportGrid_DATA.CacheItem.Data.Rows(rowIndex).ItemArray = row.ItemArray
                            End If
                        Else
                            ' New row
                            Dim newRow As DataRow = ProjectQuality_ReportGrid_DATA.CacheItem.Data.NewRow()
                            newRow.ItemArray = row.ItemArray
                            ProjectQuality_ReportGrid_DATA.CacheItem.Data.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    If errors.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errors.ToArray)}", False)
                    End If

                    If f.ProjectQuality_ReportGrid.ErrorData.Rows.Count > errors.Count Then
                        ' At least one error is still relevant
                        Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    Else
                        Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    f.ProjectQuality_ReportGrid.IsDirty = True ' Pass it back into the datasource for the grid dirty check (it compares ErrorData versus Data)
                Else
                    Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    f.ProjectQuality_ReportGrid.IsDirty = False
                End If

                ' Cleared so the next refresh starts only from fetched data unless new error rows
                ' are stored on the grid.
                f.ProjectQuality_ReportGrid.ErrorData = Nothing
                f.ProjectQuality_ReportGrid.RefreshGrid(ProjectQuality_ReportGrid_DATA.CacheItem.Data, Nothing)
                f.ProjectQuality_ReportGrid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Reloads the team member list on every call and, on the screen's first load only, resets
        ''' the team member and date filters and gives them starting values from either defaults or
        ''' the spawn parameters. It has no Try block, so a failed team member fetch leaves this
        ''' method as a ScreenDataException to the caller. It ends by showing or hiding the filter
        ''' button from Filters_IsValid.
        ''' </summary>
        Public Sub RefreshMainFilters()

            Dim f As Fields = _cfg.Fields

            ' Events stay suppressed while the filter controls are reset and reloaded, and are
            ' released before the filter button state is computed.
            WFSV.IsSuppressEvents = True

            ' Reset filters
            If Not _cfg.IsInitialised Then

                ' On first load the three main filters are cleared before the team member list is
                ' reloaded, and filled again further down.
                f.TeamMemberUIDFilterComboBox.SelectedValue = Nothing
                f.DateFromFilterDatePicker.Value = Nothing
                f.DateToFilterDatePicker.Value = Nothing

            End If

            ' Reload TeamMemberUID Filter values
            FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, False)
            ' Get(Nothing, Nothing, False) reloads the user list on every call, not just the
            ' first; a failure throws out of this method before the combo box is rebound.
            If Not FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM, False)
            ' Binds the list with DBUSERID as value and DISPLAYNAME as text, so any SelectedValue
            ' set below must be a user ID.
            f.TeamMemberUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUSERID, DBUser_SimpleList.Fields.DISPLAYNAME)

            ' Load TeamMemberUID filter values
            If Not _cfg.IsInitialised Then

                ' Defaults
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then f.TeamMemberUIDFilterComboBox.SelectedValue = WFSV.CurrentUser.UserID ' Default to the current user

                ' From Spawn parameters
                If _cfg.SpawnParameters.HasSpawnCallValue Then f.TeamMemberUIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.TeamMemberUID

            End If

            ' Load DateFrom filter value
            If Not _cfg.IsInitialised Then

                ' Defaults
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then f.DateFromFilterDatePicker.Value = RENNONOR.SysDate?.StartOfYear

                ' From Spawn parameters
                If _cfg.SpawnParameters.HasSpawnCallValue Then f.DateFromFilterDatePicker.Value = _cfg.SpawnParameters.DateFrom

            End If

            ' Load DateTo filter value
            If Not _cfg.IsInitialised Then

                ' Default
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then f.DateToFilterDatePicker.Value = RENNONOR.SysDate?.EndOfYear

                ' From Spawn parameters
                If _cfg.SpawnParameters.HasSpawnCallValue Then f.DateToFilterDatePicker.Value = _cfg.SpawnParameters.DateTo

            End If

            ' On first load the team member is now the current user and the dates span the start
            ' to the end of the year of RENNONOR.SysDate, unless the screen was spawned, in which
            ' case all three come from the spawn parameters. If SysDate is Nothing the ?. operator
            ' leaves the dates Nothing and Filters_IsValid then returns False. After first load
            ' the earlier selections are left as they were.
            WFSV.IsSuppressEvents = False

            ' Set Filter Button ModalPermissionType
            If _cfg.DataBinder.Filters_IsValid Then
                ' Valid filters enable the filter button; otherwise it is hidden, not merely
                ' disabled.
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

        End Sub

        ''' <summary>
        ''' Sets tab filter defaults only; it loads no lists and makes no data layer call.
        ''' </summary>
        Public Sub RefreshTabFilters_ProjectEfficiency_ByTeamMemberTab()

            Try

                Dim f As Fields = _cfg.Fields

                ' Reset filters
                If Not _cfg.IsInitialised Then

                    ' On the screen's first load every tab filter, the report tab's team role
                    ' included, is reset here.
                    f.ProjectEfficiency_ByTeamMember_IsTeamMemberActiveFilter = False
                    f.ProjectEfficiency_ClientIDFilterComboBox.SelectedValue = Nothing
                    f.ProjectEfficiency_ProjectIDFilterComboBox.SelectedValue = Nothing
                    f.ProjectEfficiency_TeamRoleIDFilterComboBox.SelectedValue = Nothing
                    f.ProjectQuality_Report_TeamRoleIDFilterComboBox.SelectedValue = Nothing

                End If

                ' Runs after the reset: on a first load with this tab not yet initialised the flag
                ' goes False then True, so it ends True. If only the screen is re-initialised and
                ' the tab already was, the flag ends False; once both are initialised the flag is
                ' left untouched.
                If Not _cfg.ProjectEfficiency_ByTeamMemberTab_IsInitialised Then f.ProjectEfficiency_ByTeamMember_IsTeamMemberActiveFilter = True

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Reloads the client and team role lists on every call, then reloads or clears the project
        ''' list, which depends on the selected client.
        ''' </summary>
        Public Sub RefreshTabFilters_ProjectEfficiencyTab()

            Try

                Dim f As Fields = _cfg.Fields

                ' Reload ClientID Filter values
                TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM = RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(False, Nothing, Nothing, Nothing, Nothing)
                ' A failed client fetch stops the method before any list is rebound.
                If Not TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM, False)
                ' Each Initialize runs with events suppressed, and the flag is lowered right
                ' after, so later steps run with it False.
                WFSV.IsSuppressEvents = True
                f.ProjectEfficiency_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM.Data, Client_ProjectEfficienyList.Fields.CLIENTID, Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
                WFSV.IsSuppressEvents = False

                ' Reload TeamRoleID Filter values
                TAB_PROJECTEFFICIENCY_FILTER_DATA.TeamRoleID_CACHEITEM = RENNONOR.DataLayer.TeamRole.Get(Nothing, True, False)
                ' TeamRole.Get(Nothing, True, False) differs from the report tab's
                ' TeamRole.Get(Nothing, False, True), so the two tabs' role lists can hold
                ' different roles.
                If Not TAB_PROJECTEFFICIENCY_FILTER_DATA.TeamRoleID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_PROJECTEFFICIENCY_FILTER_DATA.TeamRoleID_CACHEITEM, False)
                WFSV.IsSuppressEvents = True
                f.ProjectEfficiency_TeamRoleIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_FILTER_DATA.TeamRoleID_CACHEITEM.Data, TeamRole.Fields.TEAMROLEID, TeamRole.Fields.TEAMROLENAME)
                WFSV.IsSuppressEvents = False

                ' Reads the client after its list was reinitialised. With a client chosen, that
                ' client's projects are loaded and the project filter enabled; with none, the
                ' project filter is cleared and disabled.
                If f.ProjectEfficiency_ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' Reload ProjectID Filter values
                    TAB_PROJECTEFFICIENCY_FILTER_DATA.ProjectID_CACHEITEM = RENNONOR.DataLayer.Project_SimpleList.Get(Nothing, f.ProjectEfficiency_ClientIDFilterComboBox.SelectedValue, False, False)
                    If Not TAB_PROJECTEFFICIENCY_FILTER_DATA.ProjectID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_PROJECTEFFICIENCY_FILTER_DATA.ProjectID_CACHEITEM, False)
                    WFSV.IsSuppressEvents = True
                    f.ProjectEfficiency_ProjectIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_FILTER_DATA.ProjectID_CACHEITEM.Data, Project_SimpleList.Fields.PROJECTID, Project_SimpleList.Fields.PROJECTFULLNAME)
                    WFSV.IsSuppressEvents = False
                    ' The project combo is enabled only while a client is selected.
                    f.ProjectEfficiency_ProjectIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                Else
                    ' Set Fk_DependencyFilterID values nothing and disabled
                    f.ProjectEfficiency_ProjectIDFilterComboBox.SelectedValue = Nothing
                    ' The SelectedValue reset above runs without event suppression, unlike the
                    ' Initialize calls.
                    f.ProjectEfficiency_ProjectIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Reloads the report tab's team role list on every call and, before the tab is first
        ''' initialised, applies any team role passed in the spawn parameters.
        ''' </summary>
        Public Sub RefreshTabFilters_ProjectQuality_ReportTab()

            Try

                Dim f As Fields = _cfg.Fields

                ' Reload TeamRoleID Filter values
                TAB_PROJECTQUALITY_REPORT_FILTER_DATA.TeamRoleID_CACHEITEM = RENNONOR.DataLayer.TeamRole.Get(Nothing, False, True)
                ' A failed role fetch stops the method before the combo box is rebound.
                If Not TAB_PROJECTQUALITY_REPORT_FILTER_DATA.TeamRoleID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_PROJECTQUALITY_REPORT_FILTER_DATA.TeamRoleID_CACHEITEM, False)
                WFSV.IsSuppressEvents = True
                f.ProjectQuality_Report_TeamRoleIDFilterComboBox.Initialize(TAB_PROJECTQUALITY_REPORT_FILTER_DATA.TeamRoleID_CACHEITEM.Data, TeamRole.Fields.TEAMROLEID, TeamRole.Fields.TEAMROLENAME)
                WFSV.IsSuppressEvents = False

                ' Applied only when a spawn role is present and only before the tab is
                ' initialised; later calls do not set the role again.
                If _cfg.SpawnParameters.ProjectQuality_Report_TeamRoleID IsNot Nothing AndAlso Not _cfg.ProjectQuality_ReportTab_IsInitialised Then f.ProjectQuality_Report_TeamRoleIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProjectQuality_Report_TeamRoleID

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Decides whether the main filters allow a search: all three must be set and each date
        ''' must lie within its own picker's MinValue and MaxValue. RefreshMainFilters uses the
        ''' result to show or hide the filter button.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            Dim f As Fields = _cfg.Fields
            With f

                ' Mandatory
                If .TeamMemberUIDFilterComboBox.SelectedValue Is Nothing Then Return False
                ' The Nothing checks return early, so the range tests below only ever see set
                ' dates.
                If .DateFromFilterDatePicker.Value Is Nothing Then Return False
                If .DateToFilterDatePicker.Value Is Nothing Then Return False

                ' Within Range
                If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then Return False
                ' Bounds are inclusive: with a MaxValue of 31 December, 31 December passes and 1
                ' January of the next year returns False.
                If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then Return False
                ' DateTo is checked only against its own picker bounds; no rule here requires
                ' DateFrom to be on or before DateTo.
                If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then Return False
                If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then Return False

                ' Reached only when all three filters are set and both dates are within range.
                Return True

            End With

        End Function

        ''' <summary>
        ''' Holds no rules for this tab; it returns True whatever the tab filters hold.
        ''' </summary>
        Public Function ProjectEfficiency_ByTeamMemberTabFilters_IsValid() As Boolean

            Dim f As Fields = _cfg.Fields
            With f

                Return True

            End With

        End Function

        ''' <summary>
        ''' Returns True for any client, project and team role selection, including none.
        ''' </summary>
        Public Function ProjectEfficiencyTabFilters_IsValid() As Boolean

            Dim f As Fields = _cfg.Fields
            With f

                Return True

            End With

        End Function

        ''' <summary>
        ''' Returns True for any report team role selection, including none.
        ''' </summary>
        Public Function ProjectQuality_ReportTabFilters_IsValid() As Boolean

            Dim f As Fields = _cfg.Fields
            With f

                Return True

            End With

        End Function

    End Class

End Namespace
