Imports TELRAREL.Main.Screens.TimesheetKPI
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Enums
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports System.Data

Namespace TimesheetKPI.Details
    ''' <summary>
    ''' Loads the filter lists and both grids for the screen, applies server error rows to the
    ''' grids, and decides whether the filter button is enabled. Every method reads its controls
    ''' through _cfg.Fields.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' Holds the screen's fields, spawn parameters, initialised flags and abort state used by
        ''' every method.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' This indicates if ANY UI control values have been changed and requires saving.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#Region " Constructor "

        ''' <summary>
        ''' The constructor initialises the configuration sets.
        ''' </summary>
        ''' <param name="configuration"></param>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

#End Region

        Public Sub Refresh_TimesheetKPI_SummaryGrid()
            Dim fields As Fields = _cfg.Fields

            Try
                TimesheetKPI_SummaryGrid_DATA.CacheItem = RENNONOR.DataLayer.TimesheetKPI_SummaryList.Get(fields.DateFromFilterDatePicker.Value,
                                                                                               fields.DateToFilterDatePicker.Value,
                                                                                               fields.JobTitleGroupIDFilterComboBox.SelectedValue,
                                                                                               fields.LocationIDFilterComboBox.SelectedValue,
                                                                                               fields.ParentUserGroupIDFilterComboBox.SelectedValue,
                                                                                               fields.TeamMemberUIDFilterComboBox.SelectedValue)
                ' A failed fetch is turned into a ScreenDataException, so the Catch below passes
                ' its parameter and user text to SetAbortAndClose. Finally then raises the screen
                ' critical error.
                If Not TimesheetKPI_SummaryGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(TimesheetKPI_SummaryGrid_DATA.CacheItem)

                ' This is set before the grid is bound, so the refresh runs with full access.
                ' ApplyPermissionType at the end puts the configured permissions back.
                fields.TimesheetKPI_SummaryGrid.ControlPermissions.RuntimePermissionType = PermissionType.FullAccess
                Dim dtGrid As DataTable = TimesheetKPI_SummaryGrid_DATA.CacheItem.Data

                'Add any control columns into the cached data used for the grid.
                dtGrid.Columns.Add(New DataColumn(Fields.TimesheetKPI_SummaryGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                ' Adding a column with a DefaultValue fills that value into the rows already
                ' fetched. So every row starts valid, not deleted, unchanged and with no error.
                ' Columns.Add throws if a column of that name already exists.
                dtGrid.Columns.Add(New DataColumn(Fields.TimesheetKPI_SummaryGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dtGrid.Columns.Add(New DataColumn(Fields.TimesheetKPI_SummaryGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dtGrid.Columns.Add(New DataColumn(Fields.TimesheetKPI_SummaryGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dtGrid.Columns.Add(New DataColumn(Fields.TimesheetKPI_SummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                'Fill in details if we have a data error from the server
                If fields.TimesheetKPI_SummaryGrid.ErrorData IsNot Nothing Then

                    Dim missingRows As New List(Of String)

                    For Each row As DataRow In fields.TimesheetKPI_SummaryGrid.ErrorData.Rows

                        'Check that the current error row exists in the grid, if it doesn't, then don't skip it.
                        Dim buiTeamMemberUID As Integer? = row.Field(Of Integer?)(Fields.TimesheetKPI_SummaryGrid_Columns.TeamMemberUID.ColumnName)
                        If buiTeamMemberUID Is Nothing Then
                            'Some error messages, i.e. on adding a record, requires a new record to be added.

                            'On addition of a record on the server, any error message sent back to the client/browser, appears at the top
                            'of the grid *without* a SingleSubmitKey value, so will not appear on the grid.
                            'When an adhoc message is sent back to the client/browser a record is inserted, pushing down other items in 
                            'position. Therefore, inserts at the same location as the server grid.

                            Dim row1 As DataRow = dtGrid.NewRow()
                            ' The values are copied by position, so the error rows must have the
                            ' same column layout as dtGrid, including the five control columns
                            ' added above.
                            row1.ItemArray = row.ItemArray
                            ' Each error row without a key goes to the top, so several of them end
                            ' up in reverse order. For example, error rows A then B give B, A,
                            ' followed by the fetched rows.
                            dtGrid.Rows.InsertAt(row1, 0)
                            ' A null key cannot match any grid row, so the key lookup below is
                            ' skipped.
                            Continue For
                        End If

                        'Get rows that the error may belong to
                        Dim rowsFound As IEnumerable(Of DataRow) = From row1 As DataRow In dtGrid.Rows.Cast(Of Object).Select(Function(gridRow As Object) CType(gridRow, DataRow)) Where row1.Field(Of Integer?)(Fields.TimesheetKPI_SummaryGrid_Columns.TeamMemberUID.ColumnName) = buiTeamMemberUID Select row1

                        If rowsFound.Any Then

                            'Update non-key columns with error details from row on the server.
                            'Non-key columns include [column-errorflag] and [column-errortext]
                            Dim rowTarget As DataRow = rowsFound.ElementAt(0)
                            ' The whole ItemArray is replaced by position, so every column of the
                            ' matched row takes the server row's values, not only the error flag
                            ' and text. Only the first row with the same TeamMemberUID is updated.
                            dtGrid.Rows(dtGrid.Rows.IndexOf(rowTarget)).ItemArray = row.ItemArray

                        Else

                            Dim bytestr As String = row.Field(Of String)(Fields.TimesheetKPI_SummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' Each entry is the key column name and value, then the error text
                            ' from its first "*". For example, key 42 with text "Row 3 *Hours
                            ' missing" gives the key line followed by "*Hours missing".
                            missingRows.Add($"{Fields.TimesheetKPI_SummaryGrid_Columns.TeamMemberUID.ColumnName}: {buiTeamMemberUID}{vbNewLine}{If(bytestr.Substring(bytestr.IndexOf("*"c)) & vbNewLine, "")}")

                        End If

                    Next

                    'Some rows may be no longer present in the grid.
                    If missingRows.Count > 0 Then
                        ' One message lists all unmatched error rows, and it is shown before the
                        ' grid is rebound.
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, missingRows.ToArray)}")
                    End If

                    'If there are ANY kind of data errors to retrieve from the server, this will show the error button.
                    If fields.TimesheetKPI_SummaryGrid.ErrorData.Rows.Count > missingRows.Count Then
                        ' The error row count minus the unmatched count is the number of error
                        ' rows placed in the grid. For example, 3 error rows with 1 unmatched
                        ' shows the button, and 3 rows with 3 unmatched hides it.
                        Fields.TimesheetKPI_SummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.BrowseOnly
                    Else
                        Fields.TimesheetKPI_SummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
                    End If
                    'The grid has error data and must be flagged as dirty.
                    fields.TimesheetKPI_SummaryGrid.IsDirty = True
                Else
                    'Anytime the grid is refreshed, and no data related errors are present, hide the error button.
                    Fields.TimesheetKPI_SummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
                    fields.TimesheetKPI_SummaryGrid.IsDirty = False
                End If

                'Reset the error data table in grid to prevent accidental binding next time the grid data is refreshed.
                fields.TimesheetKPI_SummaryGrid.ErrorData = Nothing

                fields.TimesheetKPI_SummaryGrid.RefreshGrid(dtGrid)

                'If any runtime permissions are set, they will be overwritten. The lines below resets them back.
                fields.TimesheetKPI_SummaryGrid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                ' The user error message and parameter text from the failed cache item are passed
                ' on to the abort.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This runs after success as well, but it only acts when one of the Catch blocks
                ' above has set the abort flag.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Works like Refresh_TimesheetKPI_SummaryGrid, but also passes the missing-hours checkbox
        ''' to the data layer.
        ''' </summary>
        Public Sub Refresh_TimesheetKPIGrid()
            Dim fields As Fields = _cfg.Fields

            Try
                ' IsChecked.Value needs the checkbox to hold a value.
                ' RefreshTabFilters_TimesheetKPITab sets it to True on first load.
                TimesheetKPIGrid_DATA.CacheItem = RENNONOR.DataLayer.TimesheetKPI_List.Get(fields.DateFromFilterDatePicker.Value,
                                                                                               fields.DateToFilterDatePicker.Value,
                                                                                               fields.TimesheetKPI_IsMissingHoursFilterCheckBox.IsChecked.Value,
                                                                                               fields.JobTitleGroupIDFilterComboBox.SelectedValue,
                                                                                               fields.LocationIDFilterComboBox.SelectedValue,
                                                                                               fields.ParentUserGroupIDFilterComboBox.SelectedValue,
                                                                                               fields.TeamMemberUIDFilterComboBox.SelectedValue)
                If Not TimesheetKPIGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(TimesheetKPIGrid_DATA.CacheItem)

                fields.TimesheetKPIGrid.ControlPermissions.RuntimePermissionType = PermissionType.FullAccess
                Dim dtGrid As DataTable = TimesheetKPIGrid_DATA.CacheItem.Data

                'Add any control columns into the cached data used for the grid.
                dtGrid.Columns.Add(New DataColumn(Fields.TimesheetKPIGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dtGrid.Columns.Add(New DataColumn(Fields.TimesheetKPIGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dtGrid.Columns.Add(New DataColumn(Fields.TimesheetKPIGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dtGrid.Columns.Add(New DataColumn(Fields.TimesheetKPIGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dtGrid.Columns.Add(New DataColumn(Fields.TimesheetKPIGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                'Fill in details if we have a data error from the server
                If fields.TimesheetKPIGrid.ErrorData IsNot Nothing Then

                    Dim missingRows As New List(Of String)

                    For Each row As DataRow In fields.TimesheetKPIGrid.ErrorData.Rows

                        'Check that the current error row exists in the grid, if it doesn't, then don't skip it.
                        Dim buiTeamMemberUID As Integer? = row.Field(Of Integer?)(Fields.TimesheetKPIGrid_Columns.TeamMemberUID.ColumnName)
                        If buiTeamMemberUID Is Nothing Then
                            'Some error messages, i.e. on adding a record, requires a new record to be added.

                            'On addition of a record on the server, any error message sent back to the client/browser, appears at the top
                            'of the grid *without* a SingleSubmitKey value, so will not appear on the grid.
                            'When an adhoc message is sent back to the client/browser a record is inserted, pushing down other items in 
                            'position. Therefore, inserts at the same location as the server grid.

                            Dim row1 As DataRow = dtGrid.NewRow()
                            row1.ItemArray = row.ItemArray
                            dtGrid.Rows.InsertAt(row1, 0)
                            Continue For
                        End If

                        'Get rows that the error may belong to
                        Dim rowsFound As IEnumerable(Of DataRow) = From row1 As DataRow In dtGrid.Rows.Cast(Of Object).Select(Function(gridRow As Object) CType(gridRow, DataRow)) Where row1.Field(Of Integer?)(Fields.TimesheetKPIGrid_Columns.TeamMemberUID.ColumnName) = buiTeamMemberUID Select row1

                        If rowsFound.Any Then

                            'Update non-key columns with error details from row on the server.
                            'Non-key columns include [column-errorflag] and [column-errortext]
                            Dim rowTarget As DataRow = rowsFound.ElementAt(0)
                            dtGrid.Rows(dtGrid.Rows.IndexOf(rowTarget)).ItemArray = row.ItemArray

                        Else

                            Dim bytestr As String = row.Field(Of String)(Fields.TimesheetKPIGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            missingRows.Add($"{Fields.TimesheetKPIGrid_Columns.TeamMemberUID.ColumnName}: {buiTeamMemberUID}{vbNewLine}{If(bytestr.Substring(bytestr.IndexOf("*"c)) & vbNewLine, "")}")

                        End If

                    Next

                    'Some rows may be no longer present in the grid.
                    If missingRows.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, missingRows.ToArray)}")
                    End If

                    'If there are ANY kind of data errors to retrieve from the server, this will show the error button.
                    If fields.TimesheetKPIGrid.ErrorData.Rows.Count > missingRows.Count Then
                        Fields.TimesheetKPIGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.BrowseOnly
                    Else
                        Fields.TimesheetKPIGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
                    End If
                    'The grid has error data and must be flagged as dirty.
                    fields.TimesheetKPIGrid.IsDirty = True
                Else
                    'Anytime the grid is refreshed, and no data related errors are present, hide the error button.
                    Fields.TimesheetKPIGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
                    fields.TimesheetKPIGrid.IsDirty = False
                End If

                'Reset the error data table in grid to prevent accidental binding next time the grid data is refreshed.
                fields.TimesheetKPIGrid.ErrorData = Nothing

                fields.TimesheetKPIGrid.RefreshGrid(dtGrid)

                'If any runtime permissions are set, they will be overwritten. The lines below resets them back.
                fields.TimesheetKPIGrid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' There is no Try block here, so a ScreenDataException from a failed list fetch goes to
        ''' the caller.
        ''' </summary>
        Public Sub RefreshMainFilters()
            Dim fields As Fields = _cfg.Fields
            ' Events stay suppressed while filter values and lists are set, so control change
            ' handlers do not run part-way through.
            WFSV.IsSuppressEvents = True

            'Set initial values, i.e. on load
            If Not _cfg.IsInitialised Then
                ' On first load all filters are cleared. Without spawn values, Filters_IsValid
                ' then returns False because both dates are required, and the filter button gets
                ' NoAccess.
                fields.DateFromFilterDatePicker.Value = Nothing
                fields.DateToFilterDatePicker.Value = Nothing
                fields.LocationIDFilterComboBox.SelectedValue = Nothing
                fields.TeamMemberUIDFilterComboBox.SelectedValue = Nothing
                fields.JobTitleGroupIDFilterComboBox.SelectedValue = Nothing
                fields.ParentUserGroupIDFilterComboBox.SelectedValue = Nothing
            End If

            'Set initial CONTROL values when launched from a spawn call
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                ' Spawn values replace the cleared dates, but only on first load. Later refreshes
                ' keep the user's dates.
                fields.DateFromFilterDatePicker.Value = _cfg.SpawnParameters.DateFrom
            End If
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                fields.DateToFilterDatePicker.Value = _cfg.SpawnParameters.DateTo
            End If

            'Refresh themed combobox lists, retaining selected entries if any.
            'Location combobox
            FILTER_PANEL_DATA.LocationID_CACHEITEM = RENNONOR.DataLayer.Location.Get(False, Nothing)
            If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
            fields.LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Common.DAL.Silos.Location.Fields.LOCATIONID, Common.DAL.Silos.Location.Fields.LOCATIONNAME)

            'JobTitleGroup combobox
            FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM = RENNONOR.DataLayer.JobTitleGroup.Get()
            If Not FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM)
            fields.JobTitleGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobTitleGroupID_CACHEITEM.Data, Common.DAL.Silos.JobTitleGroup.Fields.JOBTITLEGROUPID, Common.DAL.Silos.JobTitleGroup.Fields.JOBTITLEGROUPNAME)

            'ParentUserGroup combobox
            FILTER_PANEL_DATA.ParentUserGroupID_CACHEITEM = RENNONOR.DataLayer.ParentUserGroup.Get()
            If Not FILTER_PANEL_DATA.ParentUserGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ParentUserGroupID_CACHEITEM)
            fields.ParentUserGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ParentUserGroupID_CACHEITEM.Data, ParentUserGroup.Fields.PARENTUSERGROUPID, ParentUserGroup.Fields.PARENTUSERGROUPNAME)

            'TeamMemberUID combobox
            FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, fields.LocationIDFilterComboBox.SelectedValue, False)
            If Not FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM)
            fields.TeamMemberUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUSERID, DBUser_SimpleList.Fields.DISPLAYNAME)

            'Set initial CONTROL values when launched from a spawn call
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                ' The spawn team member is set only after its list has been initialised, so the
                ' list it selects from is already loaded.
                fields.TeamMemberUIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.TeamMemberUID
            End If

            ' Events are turned back on before the validity check below.
            WFSV.IsSuppressEvents = False

            ''Now that the combo boxes are loaded and set, run code that relies on all filter controls to be set.
            'Refresh Modal button permissions
            If _cfg.DataBinder.Filters_IsValid Then
                ' The filter button is only available when Filters_IsValid passes, which means
                ' both dates are set and inside their picker ranges.
                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
            Else
                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
            End If

        End Sub

        Public Sub RefreshTabFilters_TimesheetKPITab()

            Try
                Dim fields As Fields = _cfg.Fields

                'Set initial values, i.e. on load
                If Not _cfg.TimesheetKPITab_IsInitialised Then
                    ' This is only set on the tab's first load, so later calls keep the user's
                    ' choice.
                    fields.TimesheetKPI_IsMissingHoursFilterCheckBox.IsChecked = True
                End If

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Both dates are required and each must lie within its own picker's MinValue and MaxValue.
        ''' The null checks come first, so the range comparisons only run on set dates.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            'If there are multiple validations then they will all get checked and the first failure found will return false.

            Dim fields As Fields = _cfg.Fields

            'Required fields have some value.

            If fields.DateFromFilterDatePicker.Value Is Nothing Then Return False
            If fields.DateToFilterDatePicker.Value Is Nothing Then Return False

            'Range fields are within a range of values.
            If fields.DateFromFilterDatePicker.Value < fields.DateFromFilterDatePicker.MinValue Then Return False
            If fields.DateFromFilterDatePicker.Value > fields.DateFromFilterDatePicker.MaxValue Then Return False
            If fields.DateToFilterDatePicker.Value < fields.DateToFilterDatePicker.MinValue Then Return False
            If fields.DateToFilterDatePicker.Value > fields.DateToFilterDatePicker.MaxValue Then Return False

            'At least one filter must have a value.
            If Not Filters_IsSelected() Then Return False

            Return True

        End Function

        ''' <summary>
        ''' Returns True as soon as any filter has a value, and a date on its own counts.
        ''' </summary>
        Public Function Filters_IsSelected() As Boolean
            'The filters are optional and if left alone will assume that nothing should be filtered.
            'If at least one filter has a value then this will return true as there is something to filter on.

            Dim fields As Fields = _cfg.Fields

            'If there is any value in any filter, then some filters are detected so the process must filter on this data. 
            'Therefore return true...

            If fields.DateFromFilterDatePicker.Value IsNot Nothing Then Return True
            If fields.DateToFilterDatePicker.Value IsNot Nothing Then Return True
            If fields.LocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If fields.TeamMemberUIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If fields.JobTitleGroupIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If fields.ParentUserGroupIDFilterComboBox.SelectedValue IsNot Nothing Then Return True

            Return False

        End Function

        ''' <summary>
        ''' Always returns True.
        ''' </summary>
        Public Function TimesheetKPITabFilters_IsValid() As Boolean
            'The tab filters have no validation rules.

            Dim fields As Fields = _cfg.Fields

            Return True

        End Function

    End Class

End Namespace
