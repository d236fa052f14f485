' Loads the data behind a performance screen's three grids and its filter controls. It reads the
' current filter values from the configuration's Fields and writes the results back into those
' controls. Each grid refresh passes the main filters, plus a tab status filter for two of the
' grids, to a data-layer list call and stores the result in a shared cache item. It then adds the
' bookkeeping columns the grid and save logic expect, merges back rows carried over from an
' earlier error, and rebinds the grid. RefreshMainFilters fills the filter combo boxes and applies
' spawn parameters on first load, and the tab-filter methods do the same for each tab's status
' combo box. Failures in the grid and tab methods are recorded on the configuration, and their
' Finally blocks turn that state into a critical-error call on the main form.
Option Strict On
Option Explicit On
Option Infer On

Imports TELRAREL.Common
Imports TELRAREL.Common.DALSearchFields
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Main.Screens.Project_DIHKPIPerformance.Details.Fields

Namespace Project_DIHKPIPerformance.Details

    ''' <summary>
    ''' Keeps no screen data of its own; every method reads and writes controls through _cfg.Fields,
    ''' so it has to be built with the same Configuration the screen uses.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' Shared screen state: it supplies the Fields control set, the spawn parameters, the
        ''' initialised flags and the abort-and-close state read by the grid and tab methods'
        ''' Finally blocks.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        '--------------------------------------------------------------------------------
        ' get fresh data for the Project_DIHKPIPerformanceSummary grid
        '--------------------------------------------------------------------------------
        Public Sub Refresh_Project_DIHKPIPerformanceSummaryGrid()

            Try

                Dim f As Fields = _cfg.Fields

                ' Arguments are positional and are read straight from the filter controls, so
                ' their order has to follow this Get's parameter list. The result is stored in the
                ' shared CacheItem before Success is checked, so a failed result also stays in the
                ' cache.
                Project_DIHKPIPerformanceSummaryGrid_DATA.CacheItem =
                    RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.Get(
                        f.DateFromFilterDatePicker.Value,
                        f.DateToFilterDatePicker.Value,
                        f.OfficeIDFilterComboBox.SelectedValue,
                        f.WorkflowTypeIDFilterComboBox.SelectedValue,
                        f.ProjectComplexityIDFilterComboBox.SelectedValue,
                        f.HasNoParentProjectFilterCheckBox.IsChecked.Value,
                        f.OfficeID_ServiceLineIDFilterComboBox.SelectedValue
                    )

                ' A failed call raises a ScreenDataException built from the cache item, and the
                ' first Catch below turns it into an abort carrying that item's message, parameter
                ' text and user message.
                If Not Project_DIHKPIPerformanceSummaryGrid_DATA.CacheItem.Success Then _
                Throw New Common.Structures.ScreenDataException(Project_DIHKPIPerformanceSummaryGrid_DATA.CacheItem)

                ' Only the runtime permission is recorded here; it takes effect when
                ' ApplyPermissionType runs after the grid has been rebound.
                f.Project_DIHKPIPerformanceSummaryGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Unlocked

                Dim DT As DataTable = Project_DIHKPIPerformanceSummaryGrid_DATA.CacheItem.Data
                ' Fresh rows start valid, not deleted, unchanged and error-free. The saved error
                ' rows are copied in below by ItemArray, which is positional, so these columns
                ' must be added first and keep the same order as in the saved error table.
                DT.Columns.Add(New DataColumn(Project_DIHKPIPerformanceSummaryGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}) 'Add the extra columns which will be needed at the Grid & Save
                DT.Columns.Add(New DataColumn(Project_DIHKPIPerformanceSummaryGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DT.Columns.Add(New DataColumn(Project_DIHKPIPerformanceSummaryGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DT.Columns.Add(New DataColumn(Project_DIHKPIPerformanceSummaryGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DT.Columns.Add(New DataColumn(Project_DIHKPIPerformanceSummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' ErrorData holds rows carried over with their error text from an earlier attempt.
                ' Merging them into the fresh table lets the user see and correct those rows
                ' instead of losing their edits.
                If f.Project_DIHKPIPerformanceSummaryGrid.ErrorData IsNot Nothing Then 'then previous errors exist
                    Dim skippedRows As New List(Of String)
                    ' Example: with three saved rows, a keyed row still present in DT overwrites
                    ' its match, a keyed row no longer present is listed in skippedRows, and a row
                    ' with no key is inserted at the top of DT.
                    For Each savedRow As DataRow In f.Project_DIHKPIPerformanceSummaryGrid.ErrorData.Rows
                        Dim inHouseKPIReportStatusID As Integer? = savedRow.Field(Of Integer?)(Project_DIHKPIPerformanceSummaryGrid_Columns.InHouseKPIReportStatusID.ColumnName)
                        If inHouseKPIReportStatusID.HasValue Then 'find the data row in DT
                            ' The match is by key value only. A DT row whose key is null never
                            ' compares equal, so it cannot be overwritten here, and only the first
                            ' match is used.
                            Dim selectedRows = From row As DataRow In DT.Rows() Where row.Field(Of Integer?)(Project_DIHKPIPerformanceSummaryGrid_Columns.InHouseKPIReportStatusID.ColumnName) = inHouseKPIReportStatusID Select row
                            If Not selectedRows.Any Then 'PKID not found
                                Dim errorText As String = savedRow.Field(Of String)(Project_DIHKPIPerformanceSummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Each entry shows the key column name and value, followed by the
                                ' row's error text from its first asterisk onward.
                                skippedRows.Add($"{Project_DIHKPIPerformanceSummaryGrid_Columns.InHouseKPIReportStatusID.ColumnName}: {inHouseKPIReportStatusID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}" & "")
                            Else
                                ' Whole-row copy: the saved values, including the user's edits and
                                ' the error columns, replace the freshly loaded values for that
                                ' key.
                                DT.Rows(DT.Rows.IndexOf(selectedRows(0))).ItemArray = savedRow.ItemArray 'refresh the saved error data
                            End If
                        Else
                            ' A row with no key has no counterpart in the fresh data, so it is
                            ' added back. InsertAt(0) puts each such row at the top, which
                            ' reverses the order of several such rows compared with ErrorData.
                            Dim row = DT.NewRow
                            row.ItemArray = savedRow.ItemArray
                            DT.Rows.InsertAt(row, 0)
                        End If
                    Next
                    ' A single message listing every skipped row is shown once after the loop, not
                    ' once per row.
                    If skippedRows.Count > 0 Then _
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, skippedRows.ToArray())}", False)
                    ' The error button stays available only if at least one saved row reached the
                    ' grid. For example, 3 saved rows with 1 skipped gives 3 > 1, so Enabled; 2
                    ' saved rows with both skipped gives 2 > 2 false, so Invisible.
                    If f.Project_DIHKPIPerformanceSummaryGrid.ErrorData.Rows.Count > skippedRows.Count Then
                        Project_DIHKPIPerformanceSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        Project_DIHKPIPerformanceSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                    End If
                    ' The grid is marked dirty because the restored rows carry unsaved changes.
                    ' Without error data the fresh load is marked clean in the Else branch.
                    f.Project_DIHKPIPerformanceSummaryGrid.IsDirty = True
                Else
                    Project_DIHKPIPerformanceSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                    f.Project_DIHKPIPerformanceSummaryGrid.IsDirty = False
                End If

                ' Cleared only after merging, so a later refresh does not apply the same rows
                ' again.
                f.Project_DIHKPIPerformanceSummaryGrid.ErrorData = Nothing 'clear the saved error data, it serves no further purpose
                ' RefreshGrid receives the table with the merged rows, and ApplyPermissionType
                ' then applies the runtime permission recorded earlier.
                f.Project_DIHKPIPerformanceSummaryGrid.RefreshGrid(DT, Nothing)

                f.Project_DIHKPIPerformanceSummaryGrid.ControlPermissions.ApplyPermissionType()

            Catch ex As Common.Structures.ScreenDataException
                ' The ScreenDataException branch passes the cache item's details on; any other
                ' exception is recorded with the exception alone.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Finally also runs on success, so whether the critical-error call happens depends
                ' on the configuration's IsAbortAndClose state, not on which branch ran.
                If _cfg.IsAbortAndClose Then
                    Main.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        '--------------------------------------------------------------------------------
        ' get fresh data for the Project_DIHKPIPerformanceByComplexitySummary grid
        '--------------------------------------------------------------------------------
        Public Sub Refresh_Project_DIHKPIPerformanceByComplexitySummaryGrid()

            Try

                Dim f As Fields = _cfg.Fields

                ' Same steps as the summary grid, except that the query also takes this tab's
                ' status filter combo box and saved error rows are matched on ProjectComplexityID.
                ' Arguments are positional, so keep them in this Get's own parameter order.
                Project_DIHKPIPerformanceByComplexitySummaryGrid_DATA.CacheItem =
                    RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.Get(
                        f.DateFromFilterDatePicker.Value,
                        f.DateToFilterDatePicker.Value,
                        f.OfficeIDFilterComboBox.SelectedValue,
                        f.ProjectComplexityIDFilterComboBox.SelectedValue,
                        f.WorkflowTypeIDFilterComboBox.SelectedValue,
                        f.HasNoParentProjectFilterCheckBox.IsChecked.Value,
                        f.Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox.SelectedValue,
                        f.OfficeID_ServiceLineIDFilterComboBox.SelectedValue
                    )

                If Not Project_DIHKPIPerformanceByComplexitySummaryGrid_DATA.CacheItem.Success Then _
                Throw New Common.Structures.ScreenDataException(Project_DIHKPIPerformanceByComplexitySummaryGrid_DATA.CacheItem)

                f.Project_DIHKPIPerformanceByComplexitySummaryGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Unlocked

                Dim DT As DataTable = Project_DIHKPIPerformanceByComplexitySummaryGrid_DATA.CacheItem.Data
                DT.Columns.Add(New DataColumn(Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}) 'Add the extra columns which will be needed at the Grid & Save
                DT.Columns.Add(New DataColumn(Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DT.Columns.Add(New DataColumn(Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DT.Columns.Add(New DataColumn(Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DT.Columns.Add(New DataColumn(Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                If f.Project_DIHKPIPerformanceByComplexitySummaryGrid.ErrorData IsNot Nothing Then 'then previous errors exist
                    Dim skippedRows As New List(Of String)
                    For Each savedRow As DataRow In f.Project_DIHKPIPerformanceByComplexitySummaryGrid.ErrorData.Rows
                        ' A saved row with no ProjectComplexityID cannot be matched, so it is
                        ' inserted at the top of DT rather than looked up.
                        Dim projectComplexityID As Integer? = savedRow.Field(Of Integer?)(Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.ProjectComplexityID.ColumnName)
                        If projectComplexityID.HasValue Then 'find the data row in DT
                            Dim selectedRows = From row As DataRow In DT.Rows() Where row.Field(Of Integer?)(Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.ProjectComplexityID.ColumnName) = projectComplexityID Select row
                            If Not selectedRows.Any Then 'PKID not found
                                Dim errorText As String = savedRow.Field(Of String)(Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                skippedRows.Add($"{Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.ProjectComplexityID.ColumnName}: {projectComplexityID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}" & "")
                            Else
                                ' The matched fresh row takes every saved value, so the saved
                                ' table's columns must line up position by position with DT after
                                ' the five added columns.
                                DT.Rows(DT.Rows.IndexOf(selectedRows(0))).ItemArray = savedRow.ItemArray  'refresh the saved error data
                            End If
                        Else
                            Dim row = DT.NewRow
                            row.ItemArray = savedRow.ItemArray
                            DT.Rows.InsertAt(row, 0)
                        End If
                    Next
                    If skippedRows.Count > 0 Then _
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, skippedRows.ToArray())}", False)
                    ' Same visibility rule as the other grids: the error button is Enabled only
                    ' when more saved rows exist than were skipped.
                    If f.Project_DIHKPIPerformanceByComplexitySummaryGrid.ErrorData.Rows.Count > skippedRows.Count Then
                        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                    End If
                    ' Restored rows hold unsaved edits, so the grid is flagged dirty; the Else
                    ' branch flags a plain reload as clean.
                    f.Project_DIHKPIPerformanceByComplexitySummaryGrid.IsDirty = True
                Else
                    Project_DIHKPIPerformanceByComplexitySummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                    f.Project_DIHKPIPerformanceByComplexitySummaryGrid.IsDirty = False
                End If

                f.Project_DIHKPIPerformanceByComplexitySummaryGrid.ErrorData = Nothing 'clear the saved error data, it serves no further purpose
                f.Project_DIHKPIPerformanceByComplexitySummaryGrid.RefreshGrid(DT, Nothing)

                f.Project_DIHKPIPerformanceByComplexitySummaryGrid.ControlPermissions.ApplyPermissionType()

            Catch ex As Common.Structures.ScreenDataException
                ' Cache-item failures pass their message, parameter text and user message on;
                ' other exceptions are recorded as they are.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The critical-error call depends only on the configuration's abort state after
                ' either Catch or a normal finish.
                If _cfg.IsAbortAndClose Then
                    Main.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        '--------------------------------------------------------------------------------
        ' get fresh data for the Project_DIHKPIPerformance grid
        '--------------------------------------------------------------------------------
        Public Sub Refresh_Project_DIHKPIPerformanceGrid()

            Try

                Dim f As Fields = _cfg.Fields

                ' Project-level grid: the query takes the main filters plus this tab's status
                ' filter, and saved error rows are matched on ProjectID.
                Project_DIHKPIPerformanceGrid_DATA.CacheItem =
                    RENNONOR.DataLayer.Project_DIHKPIPerformanceList.Get(
                        f.DateFromFilterDatePicker.Value,
                        f.DateToFilterDatePicker.Value,
                        f.OfficeIDFilterComboBox.SelectedValue,
                        f.WorkflowTypeIDFilterComboBox.SelectedValue,
                        f.ProjectComplexityIDFilterComboBox.SelectedValue,
                        f.HasNoParentProjectFilterCheckBox.IsChecked.Value,
                        f.Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox.SelectedValue,
                        f.OfficeID_ServiceLineIDFilterComboBox.SelectedValue
                    )

                If Not Project_DIHKPIPerformanceGrid_DATA.CacheItem.Success Then _
                Throw New Common.Structures.ScreenDataException(Project_DIHKPIPerformanceGrid_DATA.CacheItem)

                f.Project_DIHKPIPerformanceGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Unlocked

                Dim DT As DataTable = Project_DIHKPIPerformanceGrid_DATA.CacheItem.Data
                DT.Columns.Add(New DataColumn(Project_DIHKPIPerformanceGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}) 'Add the extra columns which will be needed at the Grid & Save
                DT.Columns.Add(New DataColumn(Project_DIHKPIPerformanceGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DT.Columns.Add(New DataColumn(Project_DIHKPIPerformanceGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DT.Columns.Add(New DataColumn(Project_DIHKPIPerformanceGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DT.Columns.Add(New DataColumn(Project_DIHKPIPerformanceGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                If f.Project_DIHKPIPerformanceGrid.ErrorData IsNot Nothing Then 'then previous errors exist
                    Dim skippedRows As New List(Of String)
                    For Each savedRow As DataRow In f.Project_DIHKPIPerformanceGrid.ErrorData.Rows
                        ' A null ProjectID marks a saved row with no counterpart in the fresh
                        ' data, so that row is inserted at the top instead of matched.
                        Dim projectID As Integer? = savedRow.Field(Of Integer?)(Project_DIHKPIPerformanceGrid_Columns.ProjectID.ColumnName)
                        If projectID.HasValue Then 'find the data row in DT
                            Dim selectedRows = From row As DataRow In DT.Rows() Where row.Field(Of Integer?)(Project_DIHKPIPerformanceGrid_Columns.ProjectID.ColumnName) = projectID Select row
                            If Not selectedRows.Any Then 'PKID not found
                                Dim errorText As String = savedRow.Field(Of String)(Project_DIHKPIPerformanceGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                skippedRows.Add($"{Project_DIHKPIPerformanceGrid_Columns.ProjectID.ColumnName}: {projectID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}" & "")
                            Else
                                ' Overwrites the matching fresh row with the saved values so the
                                ' user's edits and error text reappear for that project.
                                DT.Rows(DT.Rows.IndexOf(selectedRows(0))).ItemArray = savedRow.ItemArray  'refresh the saved error data
                            End If
                        Else
                            Dim row = DT.NewRow
                            row.ItemArray = savedRow.ItemArray
                            DT.Rows.InsertAt(row, 0)
                        End If
                    Next
                    If skippedRows.Count > 0 Then _
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, skippedRows.ToArray())}", False)
                    ' The error button is Enabled only if at least one saved row was merged; when
                    ' every saved row was skipped it is hidden.
                    If f.Project_DIHKPIPerformanceGrid.ErrorData.Rows.Count > skippedRows.Count Then
                        Project_DIHKPIPerformanceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        Project_DIHKPIPerformanceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                    End If
                    ' Marked dirty because the merged rows carry changes that have not been saved.
                    f.Project_DIHKPIPerformanceGrid.IsDirty = True
                Else
                    Project_DIHKPIPerformanceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                    f.Project_DIHKPIPerformanceGrid.IsDirty = False
                End If

                f.Project_DIHKPIPerformanceGrid.ErrorData = Nothing 'clear the saved error data, it serves no further purpose
                ' The grid is rebound only after the saved error data has been cleared, so the
                ' merged rows are applied to this table only.
                f.Project_DIHKPIPerformanceGrid.RefreshGrid(DT, Nothing)

                f.Project_DIHKPIPerformanceGrid.ControlPermissions.ApplyPermissionType()

            Catch ex As Common.Structures.ScreenDataException
                ' Both Catch branches record the failure on the configuration; the Finally below
                ' decides whether the screen closes.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    Main.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        '--------------------------------------------------------------------------------
        ' refresh the MainFilter data values
        '--------------------------------------------------------------------------------
        Public Sub RefreshMainFilters()

            ' This method has no Catch block, so a ScreenDataException thrown below reaches the
            ' caller.
            Dim f As Fields = _cfg.Fields

            ' Held True while the controls are cleared and filled. The Finally puts it back to
            ' False even when a data call throws.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try

            ' Before the screen is initialised every filter is reset, so the spawn values and
            ' defaults below start from empty controls; later refreshes skip this reset.
            If Not _cfg.IsInitialised Then
                f.DateFromFilterDatePicker.Value = Nothing
                f.DateToFilterDatePicker.Value = Nothing
                f.ProjectComplexityIDFilterComboBox.SelectedValue = Nothing
                f.OfficeID_ServiceLineIDFilterComboBox.SelectedValue = Nothing
                f.OfficeIDFilterComboBox.SelectedValue = Nothing
                f.WorkflowTypeIDFilterComboBox.SelectedValue = Nothing
                f.HasNoParentProjectFilterCheckBox.IsChecked = False
            End If

            ' Spawn values are applied only on the first pass, and only when the screen was opened
            ' with spawn values.
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then f.DateFromFilterDatePicker.Value = _cfg.SpawnParameters.DateFrom
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then f.DateToFilterDatePicker.Value = _cfg.SpawnParameters.DateTo

            ' ProjectComplexityID filter
            FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM = RENNONOR.DataLayer.ProjectComplexity.Get(Nothing)

            ' Each list is fetched and checked before its combo box is initialised, so a failure
            ' leaves that combo box and every later one unfilled.
            If Not FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM.Success Then _
            Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM, False, False)

            f.ProjectComplexityIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM.Data, DAL.Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYID, DAL.Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYNAME)

            ' The spawned selection is set after Initialize, so it is matched against the freshly
            ' bound list.
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then f.ProjectComplexityIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProjectComplexityID

            ' OfficeID_ServiceLineID filter
            FILTER_PANEL_DATA.OfficeID_ServiceLineID_CACHEITEM = RENNONOR.DataLayer.ServiceLine.Get(True)

            If Not FILTER_PANEL_DATA.OfficeID_ServiceLineID_CACHEITEM.Success Then _
            Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.OfficeID_ServiceLineID_CACHEITEM, False, False)

            ' Initialize binds the service line list, and the selected value is then available for
            ' the office lookup further down.
            f.OfficeID_ServiceLineIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OfficeID_ServiceLineID_CACHEITEM.Data, DAL.Silos.ServiceLine.Fields.SERVICELINEID, DAL.Silos.ServiceLine.Fields.SERVICELINENAME)

            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then f.OfficeID_ServiceLineIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.OfficeID_ServiceLineID

            'WorkflowTypeID filter
            FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM = RENNONOR.DataLayer.WorkflowType.Get(Nothing, Nothing)

            If Not FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM.Success Then _
            Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM, False, False)

            f.WorkflowTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM.Data, DAL.Silos.WorkflowType.Fields.WORKFLOWTYPEID, DAL.Silos.WorkflowType.Fields.WORKFLOWTYPENAME)

            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then f.WorkflowTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.WorkflowTypeID

            'HasNoParentProject filter
            If Not _cfg.IsInitialised Then
                ' Without spawn values the checkbox defaults to True on first load; with them it
                ' takes the spawned value. Later refreshes leave it unchanged.
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then f.HasNoParentProjectFilterCheckBox.IsChecked = True
                If _cfg.SpawnParameters.HasSpawnCallValue Then f.HasNoParentProjectFilterCheckBox.IsChecked = _cfg.SpawnParameters.HasNoParentProject
            End If

            ' OfficeID filter 
            FILTER_PANEL_DATA.OfficeID_CACHEITEM = RENNONOR.DataLayer.Office_SimpleList.Get(f.OfficeID_ServiceLineIDFilterComboBox.SelectedValue)

            ' The office list fetched just above takes the selected service line as its argument,
            ' so the service line selection, including a spawned one, must be set first. For
            ' example, a spawned service line narrows the office list before the spawned office is
            ' selected.
            If Not FILTER_PANEL_DATA.OfficeID_CACHEITEM.Success Then _
            Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.OfficeID_CACHEITEM, False, False)

            f.OfficeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OfficeID_CACHEITEM.Data, DAL.Silos.Office_SimpleList.Fields.OFFICEID, DAL.Silos.Office_SimpleList.Fields.OFFICENAME)

            ' The spawned office is applied last, against the list built for the selected service
            ' line.
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then f.OfficeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.OfficeID

            Finally
                ' Always runs, so the suppression flag is reset even when a ScreenDataException
                ' leaves the method.
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try

            ' Checked after events are re-enabled. The filter button is Unlocked only when both
            ' dates are set and inside their pickers' ranges; otherwise it is hidden.
            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Unlocked
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            End If

            f = Nothing

        End Sub

        '--------------------------------------------------------------------------------
        ' refresh Tab filters
        '--------------------------------------------------------------------------------
        Public Sub RefreshTabFilters_Project_DIHKPIPerformanceByComplexitySummaryTab()

            Try

                Dim f As Fields = _cfg.Fields

                ' The status list is fetched and checked before events are suppressed, so a failed
                ' call throws without touching the suppression flag.
                TAB_PROJECT_DIHKPIPERFORMANCEBYCOMPLEXITYSUMMARY_FILTER_DATA.InHouseKPIReportStatusID_CACHEITEM = RENNONOR.DataLayer.KPIReportStatus.Get

                If Not TAB_PROJECT_DIHKPIPERFORMANCEBYCOMPLEXITYSUMMARY_FILTER_DATA.InHouseKPIReportStatusID_CACHEITEM.Success Then _
                Throw New Common.Structures.ScreenDataException(TAB_PROJECT_DIHKPIPERFORMANCEBYCOMPLEXITYSUMMARY_FILTER_DATA.InHouseKPIReportStatusID_CACHEITEM)

                ' Suppression covers only the Initialize call; the spawned selection below is made
                ' after suppression is turned off.
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

                f.Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox.Initialize(TAB_PROJECT_DIHKPIPERFORMANCEBYCOMPLEXITYSUMMARY_FILTER_DATA.InHouseKPIReportStatusID_CACHEITEM.Data, DAL.Silos.KPIReportStatus.Fields.KPIREPORTSTATUSID, DAL.Silos.KPIReportStatus.Fields.KPIREPORTSTATUSNAME)

                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

                ' The spawned status is applied only while this tab is not yet initialised, so
                ' later refreshes do not apply it again.
                If _cfg.SpawnParameters.Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusID.HasValue AndAlso
               Not _cfg.Project_DIHKPIPerformanceByComplexitySummaryTab_IsInitialised Then _
               f.Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusID

                f = Nothing

            Catch ex As Common.Structures.ScreenDataException
                ' Failures are recorded on the configuration, and the Finally decides whether the
                ' screen reports a critical error.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    Main.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        '--------------------------------------------------------------------------------
        ' refresh Tab filters
        '--------------------------------------------------------------------------------
        Public Sub RefreshTabFilters_Project_DIHKPIPerformanceTab()

            Try

                Dim f As Fields = _cfg.Fields

                ' Same steps as the complexity tab, but for the project tab's status combo box,
                ' guarded by that tab's own initialised flag.
                TAB_PROJECT_DIHKPIPERFORMANCE_FILTER_DATA.InHouseKPIReportStatusID_CACHEITEM = RENNONOR.DataLayer.KPIReportStatus.Get

                If Not TAB_PROJECT_DIHKPIPERFORMANCE_FILTER_DATA.InHouseKPIReportStatusID_CACHEITEM.Success Then _
                Throw New Common.Structures.ScreenDataException(TAB_PROJECT_DIHKPIPERFORMANCE_FILTER_DATA.InHouseKPIReportStatusID_CACHEITEM)

                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

                f.Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox.Initialize(TAB_PROJECT_DIHKPIPERFORMANCE_FILTER_DATA.InHouseKPIReportStatusID_CACHEITEM.Data, DAL.Silos.KPIReportStatus.Fields.KPIREPORTSTATUSID, DAL.Silos.KPIReportStatus.Fields.KPIREPORTSTATUSNAME)

                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

                ' Uses this tab's spawn parameter and initialised flag, so each tab applies its
                ' spawned status independently.
                If _cfg.SpawnParameters.Project_DIHKPIPerformance_InHouseKPIReportStatusID.HasValue AndAlso
               Not _cfg.Project_DIHKPIPerformanceTab_IsInitialised Then _
               f.Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.Project_DIHKPIPerformance_InHouseKPIReportStatusID

                f = Nothing

            Catch ex As Common.Structures.ScreenDataException
                ' The ScreenDataException branch passes the cache item's details; any other
                ' exception is recorded on its own.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    Main.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        '--------------------------------------------------------------------------------
        ' check the main filters' values
        '--------------------------------------------------------------------------------
        Public Function Filters_IsValid() As Boolean

            Dim f As Fields = _cfg.Fields

            ' Both dates are required. A null From or To date makes the filters invalid; for
            ' example, From set and To empty returns False.
            If Not f.DateFromFilterDatePicker.Value.HasValue Then Return False
            If Not f.DateToFilterDatePicker.Value.HasValue Then Return False
            ' Each date must lie within its own picker's MinValue and MaxValue, bounds included. A
            ' From date one day past its MaxValue returns False, and the From date is not compared
            ' with the To date.
            If f.DateFromFilterDatePicker.Value < f.DateFromFilterDatePicker.MinValue Then Return False
            If f.DateFromFilterDatePicker.Value > f.DateFromFilterDatePicker.MaxValue Then Return False
            If f.DateToFilterDatePicker.Value < f.DateToFilterDatePicker.MinValue Then Return False
            If f.DateToFilterDatePicker.Value > f.DateToFilterDatePicker.MaxValue Then Return False

            ' Reached only when both dates are present and within range; the result controls the
            ' filter button's visibility in RefreshMainFilters.
            Return True

        End Function

        '--------------------------------------------------------------------------------
        ' check the Tab filters' values
        '--------------------------------------------------------------------------------
        Public Function Project_DIHKPIPerformanceByComplexitySummaryTabFilters_IsValid() As Boolean

            Dim f As Fields = _cfg.Fields

            ' No tab-level condition is checked, so this returns True whatever the tab's controls
            ' hold.
            Return True

        End Function

        '--------------------------------------------------------------------------------
        ' check the Tab filters' values
        '--------------------------------------------------------------------------------
        Public Function Project_DIHKPIPerformanceTabFilters_IsValid() As Boolean

            Dim f As Fields = _cfg.Fields

            ' No condition on this tab's status filter is checked, so the result is True in every
            ' state.
            Return True

        End Function

    End Class

End Namespace
