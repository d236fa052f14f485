' Loads the pipeline-performance screen's four grids and fills its filter controls, reaching every
' control through the Configuration given to the constructor. Each grid refresh reads the main
' filters from the Fields, and the two detail grids also read their tab combo boxes. It fetches a
' data table into a cache item, adds five bookkeeping columns, and merges back any row errors the
' grid still holds. Then it rebinds the grid and applies its permissions. RefreshMainFilters sets
' the report date and parent-project defaults on first load and enables the filter button through
' Filters_IsValid. The two tab filter methods fill the combo boxes whose SelectedValue the detail
' refreshes pass to the data layer, and failures in the grid and tab methods are flagged on the
' configuration and handed to MainForm.ScreenCriticalError in a Finally block.
Option Strict On
Option Explicit On
Option Infer On

Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Listboxes
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Helpers

Namespace Project_PipelinePerformance.Details

Public Class DataBinder


#Region " Configuration Variables "

    ''' <summary>
    ''' Shared screen configuration; every method reads controls through _cfg.Fields, spawn values
    ''' through _cfg.SpawnParameters and reports failures through _cfg.SetAbortAndClose, so the
    ''' filter and grid state lives there rather than in this class.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " Form Level Variables "

    Property IsDirty As Boolean = False

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Only the reference is stored; Fields, SpawnParameters and the initialisation flags are read
    ''' from it again on every call, so each method sees the configuration's current values.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

#End Region

#Region " Grid Refresh Methods "

    ''' <summary>
    ''' Refreshes the summary grid from the report date and parent-project filters, using
    ''' KPIStatusID to match retained error rows to fetched rows. The steps run in a fixed order:
    ''' fetch, add bookkeeping columns, merge errors into the table, clear ErrorData, rebind with
    ''' the merged table, then apply permissions.
    ''' </summary>
    Public Sub Refresh_Project_PipelinePerformanceSummaryGrid()
        Dim f As Fields = _cfg.Fields
        ' HasNoParentProjectFilterCheckBox.IsChecked is read with .Value in the fetch below, so
        ' the checkbox must hold True or False; otherwise the read throws and the general catch
        ' aborts the screen. RefreshMainFilters assigns it on first load.
        Try

            '** Retrieve data
            Project_PipelinePerformanceSummaryGrid_DATA.CACHEITEM = RENNONOR.DataLayer.Project_PipelinePerformanceSummaryList.Get(f.HasNoParentProjectFilterCheckBox.IsChecked.Value, f.ReportDateFilterDatePicker.Value)
            ' A failed fetch is wrapped in a ScreenDataException, so nothing below runs: the grid
            ' is not rebound and its ErrorData is left in place, and the first catch receives the
            ' failure details.
            If Not Project_PipelinePerformanceSummaryGrid_DATA.CACHEITEM.Success Then Throw New ScreenDataException(Project_PipelinePerformanceSummaryGrid_DATA.CACHEITEM, False, False)

            '** Apply permissions
            f.Project_PipelinePerformanceSummaryGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

            '** Mark cache data
            Dim d As DataTable = Project_PipelinePerformanceSummaryGrid_DATA.CACHEITEM.Data

            '** Customize cache data template table for use with grid
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceSummaryGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            ' A column added with a DefaultValue to a table that already holds rows fills that
            ' value into every existing row, so each fetched row starts valid, not deleted,
            ' unchanged, unflagged and with empty error text. The fetched table must not already
            ' contain a column of any of these five names, or Add throws.
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceSummaryGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceSummaryGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceSummaryGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceSummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            '** If availabled, refresh grid row error data
            If f.Project_PipelinePerformanceSummaryGrid.ErrorData IsNot Nothing Then
                ' Gets one entry for each error row whose key is no longer in the fetched data;
                ' its count is compared with the number of error rows to decide the error button's
                ' permission.
                Dim errorText As New List(Of String)

                '*** Update return values with grid record errors
                For Each errorRow As DataRow In f.Project_PipelinePerformanceSummaryGrid.ErrorData.Rows

                    '*** Attempt to update existing row
                    Dim identifier As Integer? = errorRow.Field(Of Integer?)(Fields.Project_PipelinePerformanceSummaryGrid_Columns.KPIStatusID.ColumnName)
                    ' Each error row falls into one of three cases: its key matches a fetched row,
                    ' which is replaced; its key matches none, which is only reported; or it has
                    ' no key, which is inserted as a new row.
                    If identifier.HasValue Then

                        '**** retrieve existing row
                        Dim modifyRows = From row As DataRow In d.Rows
                                         Where row.Field(Of Integer?)(Fields.Project_PipelinePerformanceSummaryGrid_Columns.KPIStatusID.ColumnName) = identifier
                                         Select row

                        '**** if exists then update values
                        If modifyRows.Any Then
                            ' The query compares nullable integers, so fetched rows with no
                            ' KPIStatusID never match; if the key occurs in several rows only the
                            ' first match is replaced. ItemArray is copied by position, so
                            ' ErrorData must have d's column order, including the five columns
                            ' added above.
                            d.Rows(d.Rows.IndexOf(modifyRows(0))).ItemArray = errorRow.ItemArray
                        Else
                            Dim errorDescription As String = errorRow.Field(Of String)(Fields.Project_PipelinePerformanceSummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' Each entry is the key column's name and value, a new line, then the
                            ' error text from its first '*' onward and another new line; key 9
                            ' with text "Save failed *Name required" yields the name, ": 9", a
                            ' break, "*Name required" and a break.
                            errorText.Add($"{Fields.Project_PipelinePerformanceSummaryGrid_Columns.KPIStatusID.ColumnName}: {identifier}{vbNewLine}{String.Concat(errorDescription.Substring(errorDescription.IndexOf("*"c)), vbNewLine) & ""}")
                        End If
                    Else

                        '**** Add new row
                        Dim dr As DataRow = d.NewRow
                        dr.ItemArray = errorRow.ItemArray
                        ' Inserting at index 0 puts keyless error rows at the top, each above the
                        ' one added before it, so error rows A then B appear on the grid as B
                        ' above A.
                        d.Rows.InsertAt(dr, 0)
                    End If
                Next

                '*** Notify user of any errors that could not be displayed on the grid
                If errorText.Count > 0 Then
                    ' All unmatched keys go into a single dialog after the loop, one entry after
                    ' another, rather than one dialog per row.
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, errorText.ToArray)}", False)
                End If

                '*** Set row error button permission
                If f.Project_PipelinePerformanceSummaryGrid.ErrorData.Rows.Count > errorText.Count Then
                    ' The error button column is usable only when at least one error row landed on
                    ' the grid: 3 error rows with 1 unmatched gives 3 > 1 and Edit, while 2 rows
                    ' both unmatched gives 2 > 2, which is false, and Disabled. The permission is
                    ' set on the column definition through the Fields type, not through the
                    ' instance f.
                    Fields.Project_PipelinePerformanceSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Edit
                Else
                    Fields.Project_PipelinePerformanceSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                End If

                '*** Set datasource dirty flag
                f.Project_PipelinePerformanceSummaryGrid.IsDirty = True

            Else

                '** If no row errors exist, hide row error button column
                Fields.Project_PipelinePerformanceSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                ' The grid's dirty flag is True whenever ErrorData was present, even if every
                ' error row was unmatched, and False otherwise, so each successful refresh
                ' overwrites the grid's earlier dirty state.
                f.Project_PipelinePerformanceSummaryGrid.IsDirty = False
            End If
            ' Clearing ErrorData after the merge makes the next refresh take the no-error branch
            ' unless new error rows are stored on the grid first; an exception before this line
            ' leaves the errors in place.
            f.Project_PipelinePerformanceSummaryGrid.ErrorData = Nothing

            '** Refresh grid
            f.Project_PipelinePerformanceSummaryGrid.RefreshGrid(d, Nothing)
            ' Runs after RefreshGrid and after both the Edit runtime permission and the error
            ' button's design permission have been set, so it applies the values chosen in this
            ' call.
            f.Project_PipelinePerformanceSummaryGrid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
            ' ScreenDataException is caught before the general Exception so its message, parameter
            ' text and user message reach SetAbortAndClose; any other exception passes only the
            ' exception object.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally
            ' The Finally tests the configuration's abort flag rather than whether this call
            ' failed, so an abort already flagged on _cfg also leads to ScreenCriticalError here,
            ' even after a successful refresh.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same sequence as the summary refresh, adding the in-house KPI status combo's
    ''' SelectedValue as a third filter and using ProjectID as the key that matches error rows to
    ''' fetched rows. The combo's list is filled by
    ''' RefreshTabFilters_Project_PipelinePerformanceTab.
    ''' </summary>
    Public Sub Refresh_Project_PipelinePerformanceGrid()
        Dim f As Fields = _cfg.Fields
        Try

            '** Retrieve data
            Project_PipelinePerformanceGrid_DATA.CACHEITEM = RENNONOR.DataLayer.Project_PipelinePerformanceList.Get(f.HasNoParentProjectFilterCheckBox.IsChecked.Value, f.ReportDateFilterDatePicker.Value, f.Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox.SelectedValue)
            ' As in the summary refresh, a failed fetch stops before any columns are added,
            ' leaving the grid and its ErrorData untouched.
            If Not Project_PipelinePerformanceGrid_DATA.CACHEITEM.Success Then Throw New ScreenDataException(Project_PipelinePerformanceGrid_DATA.CACHEITEM, False, False)

            '** Apply permissions
            f.Project_PipelinePerformanceGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

            '** Mark cache data
            Dim d As DataTable = Project_PipelinePerformanceGrid_DATA.CACHEITEM.Data

            '** Customize cache data template table for use with grid
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            '** If availabled, refresh grid row error data
            If f.Project_PipelinePerformanceGrid.ErrorData IsNot Nothing Then
                Dim errorText As New List(Of String)

                '*** Update return values with grid record errors
                For Each errorRow As DataRow In f.Project_PipelinePerformanceGrid.ErrorData.Rows

                    '*** Attempt to update existing row
                    Dim identifier As Integer? = errorRow.Field(Of Integer?)(Fields.Project_PipelinePerformanceGrid_Columns.ProjectID.ColumnName)
                    ' ProjectID decides between replace, report and insert here; an error row
                    ' whose ProjectID is Nothing is always inserted at the top.
                    If identifier.HasValue Then

                        '**** retrieve existing row
                        Dim modifyRows = From row As DataRow In d.Rows
                                         Where row.Field(Of Integer?)(Fields.Project_PipelinePerformanceGrid_Columns.ProjectID.ColumnName) = identifier
                                         Select row

                        '**** if exists then update values
                        If modifyRows.Any Then
                            ' The first fetched row with the same ProjectID receives the error
                            ' row's values by position, including its error flag and text columns.
                            d.Rows(d.Rows.IndexOf(modifyRows(0))).ItemArray = errorRow.ItemArray
                        Else
                            Dim errorDescription As String = errorRow.Field(Of String)(Fields.Project_PipelinePerformanceGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' The dialog entry names the ProjectID column and value, followed by
                            ' the error text from its first '*'.
                            errorText.Add($"{Fields.Project_PipelinePerformanceGrid_Columns.ProjectID.ColumnName}: {identifier}{vbNewLine}{String.Concat(errorDescription.Substring(errorDescription.IndexOf("*"c)), vbNewLine) & ""}")
                        End If
                    Else

                        '**** Add new row
                        Dim dr As DataRow = d.NewRow
                        dr.ItemArray = errorRow.ItemArray
                        d.Rows.InsertAt(dr, 0)
                    End If
                Next

                '*** Notify user of any errors that could not be displayed on the grid
                If errorText.Count > 0 Then
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, errorText.ToArray)}", False)
                End If

                '*** Set row error button permission
                If f.Project_PipelinePerformanceGrid.ErrorData.Rows.Count > errorText.Count Then
                    Fields.Project_PipelinePerformanceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Edit
                Else
                    Fields.Project_PipelinePerformanceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                End If

                '*** Set datasource dirty flag
                f.Project_PipelinePerformanceGrid.IsDirty = True

            Else

                '** If no row errors exist, hide row error button column
                Fields.Project_PipelinePerformanceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                f.Project_PipelinePerformanceGrid.IsDirty = False
            End If
            ' Cleared only on the success path, so a later refresh does not merge the same errors
            ' again.
            f.Project_PipelinePerformanceGrid.ErrorData = Nothing

            '** Refresh grid
            f.Project_PipelinePerformanceGrid.RefreshGrid(d, Nothing)
            f.Project_PipelinePerformanceGrid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the team-role summary grid with the same two main filters as the KPI summary grid,
    ''' using TeamRoleID as the key for merging retained error rows.
    ''' </summary>
    Public Sub Refresh_Project_PipelinePerformanceByTeamRoleSummaryGrid()
        Dim f As Fields = _cfg.Fields
        Try

            '** Retrieve data
            Project_PipelinePerformanceByTeamRoleSummaryGrid_DATA.CACHEITEM = RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleSummaryList.Get(f.HasNoParentProjectFilterCheckBox.IsChecked.Value, f.ReportDateFilterDatePicker.Value)
            If Not Project_PipelinePerformanceByTeamRoleSummaryGrid_DATA.CACHEITEM.Success Then Throw New ScreenDataException(Project_PipelinePerformanceByTeamRoleSummaryGrid_DATA.CACHEITEM, False, False)

            '** Apply permissions
            f.Project_PipelinePerformanceByTeamRoleSummaryGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

            '** Mark cache data
            Dim d As DataTable = Project_PipelinePerformanceByTeamRoleSummaryGrid_DATA.CACHEITEM.Data

            '** Customize cache data template table for use with grid
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            '** If availabled, refresh grid row error data
            If f.Project_PipelinePerformanceByTeamRoleSummaryGrid.ErrorData IsNot Nothing Then
                Dim errorText As New List(Of String)

                '*** Update return values with grid record errors
                For Each errorRow As DataRow In f.Project_PipelinePerformanceByTeamRoleSummaryGrid.ErrorData.Rows

                    '*** Attempt to update existing row
                    Dim identifier As Integer? = errorRow.Field(Of Integer?)(Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.TeamRoleID.ColumnName)
                    ' Error rows with a TeamRoleID are matched against the fetched team-role rows;
                    ' those without one become new top rows.
                    If identifier.HasValue Then

                        '**** retrieve existing row
                        Dim modifyRows = From row As DataRow In d.Rows
                                         Where row.Field(Of Integer?)(Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.TeamRoleID.ColumnName) = identifier
                                         Select row

                        '**** if exists then update values
                        If modifyRows.Any Then
                            d.Rows(d.Rows.IndexOf(modifyRows(0))).ItemArray = errorRow.ItemArray
                        Else
                            Dim errorDescription As String = errorRow.Field(Of String)(Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' An unmatched team role is listed by its TeamRoleID column name and
                            ' value with the error text from its first '*'.
                            errorText.Add($"{Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.TeamRoleID.ColumnName}: {identifier}{vbNewLine}{String.Concat(errorDescription.Substring(errorDescription.IndexOf("*"c)), vbNewLine) & ""}")
                        End If
                    Else

                        '**** Add new row
                        Dim dr As DataRow = d.NewRow
                        dr.ItemArray = errorRow.ItemArray
                        d.Rows.InsertAt(dr, 0)
                    End If
                Next

                '*** Notify user of any errors that could not be displayed on the grid
                If errorText.Count > 0 Then
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, errorText.ToArray)}", False)
                End If

                '*** Set row error button permission
                If f.Project_PipelinePerformanceByTeamRoleSummaryGrid.ErrorData.Rows.Count > errorText.Count Then
                    Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Edit
                Else
                    Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                End If

                '*** Set datasource dirty flag
                f.Project_PipelinePerformanceByTeamRoleSummaryGrid.IsDirty = True

            Else

                '** If no row errors exist, hide row error button column
                Fields.Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                f.Project_PipelinePerformanceByTeamRoleSummaryGrid.IsDirty = False
            End If
            ' Cleared after the merge so the error rows are applied once per set stored on the
            ' grid.
            f.Project_PipelinePerformanceByTeamRoleSummaryGrid.ErrorData = Nothing

            '** Refresh grid
            f.Project_PipelinePerformanceByTeamRoleSummaryGrid.RefreshGrid(d, Nothing)
            f.Project_PipelinePerformanceByTeamRoleSummaryGrid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the team-role detail grid, passing the in-house KPI status, role KPI status and
    ''' team role combo values in that order after the two main filters, and uses ProjectID as the
    ''' merge key.
    ''' </summary>
    Public Sub Refresh_Project_PipelinePerformanceByTeamRoleGrid()
        Dim f As Fields = _cfg.Fields
        Try

            '** Retrieve data
            Project_PipelinePerformanceByTeamRoleGrid_DATA.CACHEITEM = RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.Get(f.HasNoParentProjectFilterCheckBox.IsChecked.Value, f.ReportDateFilterDatePicker.Value, f.Project_PipelinePerformanceByTeamRole_InHouseKPIStatusIDFilterComboBox.SelectedValue, f.Project_PipelinePerformanceByTeamRole_RoleKPIStatusIDFilterComboBox.SelectedValue, f.Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox.SelectedValue)
            If Not Project_PipelinePerformanceByTeamRoleGrid_DATA.CACHEITEM.Success Then Throw New ScreenDataException(Project_PipelinePerformanceByTeamRoleGrid_DATA.CACHEITEM, False, False)

            '** Apply permissions
            f.Project_PipelinePerformanceByTeamRoleGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

            '** Mark cache data
            Dim d As DataTable = Project_PipelinePerformanceByTeamRoleGrid_DATA.CACHEITEM.Data

            '** Customize cache data template table for use with grid
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            d.Columns.Add(New DataColumn(Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            '** If availabled, refresh grid row error data
            If f.Project_PipelinePerformanceByTeamRoleGrid.ErrorData IsNot Nothing Then
                Dim errorText As New List(Of String)

                '*** Update return values with grid record errors
                For Each errorRow As DataRow In f.Project_PipelinePerformanceByTeamRoleGrid.ErrorData.Rows

                    '*** Attempt to update existing row
                    Dim identifier As Integer? = errorRow.Field(Of Integer?)(Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.ProjectID.ColumnName)
                    ' The key is ProjectID alone, so when the fetched data holds several rows for
                    ' one project, an error row replaces only the first of them.
                    If identifier.HasValue Then

                        '**** retrieve existing row
                        Dim modifyRows = From row As DataRow In d.Rows
                                         Where row.Field(Of Integer?)(Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.ProjectID.ColumnName) = identifier
                                         Select row

                        '**** if exists then update values
                        If modifyRows.Any Then
                            d.Rows(d.Rows.IndexOf(modifyRows(0))).ItemArray = errorRow.ItemArray
                        Else
                            Dim errorDescription As String = errorRow.Field(Of String)(Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' The dialog entry uses the ProjectID column, so two unmatched error
                            ' rows for the same project appear as two entries with the same key.
                            errorText.Add($"{Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.ProjectID.ColumnName}: {identifier}{vbNewLine}{String.Concat(errorDescription.Substring(errorDescription.IndexOf("*"c)), vbNewLine) & ""}")
                        End If
                    Else

                        '**** Add new row
                        Dim dr As DataRow = d.NewRow
                        dr.ItemArray = errorRow.ItemArray
                        d.Rows.InsertAt(dr, 0)
                    End If
                Next

                '*** Notify user of any errors that could not be displayed on the grid
                If errorText.Count > 0 Then
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, errorText.ToArray)}", False)
                End If

                '*** Set row error button permission
                If f.Project_PipelinePerformanceByTeamRoleGrid.ErrorData.Rows.Count > errorText.Count Then
                    Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Edit
                Else
                    Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                End If

                '*** Set datasource dirty flag
                f.Project_PipelinePerformanceByTeamRoleGrid.IsDirty = True

            Else

                '** If no row errors exist, hide row error button column
                Fields.Project_PipelinePerformanceByTeamRoleGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                ' Cleared dirty state means no retained errors were merged into this grid in this
                ' refresh.
                f.Project_PipelinePerformanceByTeamRoleGrid.IsDirty = False
            End If
            f.Project_PipelinePerformanceByTeamRoleGrid.ErrorData = Nothing

            '** Refresh grid
            f.Project_PipelinePerformanceByTeamRoleGrid.RefreshGrid(d, Nothing)
            f.Project_PipelinePerformanceByTeamRoleGrid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
            ' The same two-level catch as the other refreshes: screen data failures keep their
            ' details, other exceptions pass only the exception.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region " Collection Refresh Methods "

    ''' <summary>
    ''' Sets up the report date and parent-project filters; the defaults run only while
    ''' _cfg.IsInitialised is False, so later calls only re-evaluate the filter button.
    ''' IsSuppressEvents is held True while the values are written and reset before the button state
    ''' is computed. There is no try block, so exceptions here propagate to the caller.
    ''' </summary>
    Public Sub RefreshMainFilters()
        Dim f As Fields = _cfg.Fields
        WFSV.IsSuppressEvents = True

        '** Initialise filters
        If Not _cfg.IsInitialised Then
            ' On first load both filters are cleared before the default blocks below assign them.
            f.ReportDateFilterDatePicker.Value = Nothing
            f.HasNoParentProjectFilterCheckBox.IsChecked = False
        End If

        '** default values
        If Not _cfg.IsInitialised Then
            ' Without spawn parameters, the date defaults to the day before RENNONOR.SysDate. If
            ' SysDate is Nothing, the ?. leaves the date empty, which Filters_IsValid rejects, so
            ' the filter button is disabled. With spawn parameters, the caller's ReportDate is
            ' used as given.
            If Not _cfg.SpawnParameters.HasSpawnCallValue Then f.ReportDateFilterDatePicker.Value = RENNONOR.SysDate?.AddDays(-1)
            If _cfg.SpawnParameters.HasSpawnCallValue Then f.ReportDateFilterDatePicker.Value = _cfg.SpawnParameters.ReportDate
        End If

        '** default values
        If Not _cfg.IsInitialised Then
            ' Without spawn parameters the parent-project checkbox defaults to checked; with them
            ' it takes the caller's HasNoParentProject. Both branches assign it, which the grid
            ' refreshes rely on when they read IsChecked.Value.
            If Not _cfg.SpawnParameters.HasSpawnCallValue Then f.HasNoParentProjectFilterCheckBox.IsChecked = True
            If _cfg.SpawnParameters.HasSpawnCallValue Then f.HasNoParentProjectFilterCheckBox.IsChecked = _cfg.SpawnParameters.HasNoParentProject
        End If

        ' Suppression ends before the validity check, so the button permission below is set with
        ' events enabled.
        WFSV.IsSuppressEvents = False

        '** Update filter panel filter button state
        If _cfg.DataBinder.Filters_IsValid Then
            ' Filters_IsValid is called through _cfg.DataBinder; the button is enabled only when
            ' the report date passes, and this runs on every call, not only on first load.
            f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
        Else
            f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        f = Nothing
    End Sub

    ''' <summary>
    ''' Fills the in-house KPI status combo for the pipeline performance tab from
    ''' KPIStatus.Get(False), using the KPISTATUSID and KPISTATUSNAME fields. A failed load throws
    ''' before the combo is touched. A spawn value is applied only while
    ''' Project_PipelinePerformanceTab_IsInitialised is False.
    ''' </summary>
    Public Sub RefreshTabFilters_Project_PipelinePerformanceTab()
        Try
            Dim f As Fields = _cfg.Fields

            '** Load collection data 
            TAB_PROJECT_PIPELINEPERFORMANCE_FILTER_DATA.InHouseKPIStatusID_CACHEITEM = RENNONOR.DataLayer.KPIStatus.Get(False)
            If Not TAB_PROJECT_PIPELINEPERFORMANCE_FILTER_DATA.InHouseKPIStatusID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_PROJECT_PIPELINEPERFORMANCE_FILTER_DATA.InHouseKPIStatusID_CACHEITEM, False, False)

            ' Suppression starts only after a successful load, so a failed fetch never leaves
            ' IsSuppressEvents set.
            WFSV.IsSuppressEvents = True

            '** Initialise listbox controls
            f.Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox.Initialize(
                   TAB_PROJECT_PIPELINEPERFORMANCE_FILTER_DATA.InHouseKPIStatusID_CACHEITEM.Data,
                   TELRAREL.Common.DAL.Silos.KPIStatus.Fields.KPISTATUSID,
                   TELRAREL.Common.DAL.Silos.KPIStatus.Fields.KPISTATUSNAME
                   )

            ' The spawn selection below is made after suppression ends, so it is not covered by
            ' IsSuppressEvents.
            WFSV.IsSuppressEvents = False

            '** Set spawn source filter 
            If _cfg.SpawnParameters.Project_PipelinePerformance_InHouseKPIStatusID.HasValue AndAlso Not _cfg.Project_PipelinePerformanceTab_IsInitialised Then f.Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.Project_PipelinePerformance_InHouseKPIStatusID

            f = Nothing

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the team-role tab's three combos in order: team role from TeamRole.Get(Nothing, False,
    ''' False), role KPI status from KPIStatus.Get(True), then in-house KPI status from
    ''' KPIStatus.Get(False). Each load is checked before its combo is initialised, so a failure
    ''' stops the sequence and the remaining combos keep their earlier contents.
    ''' </summary>
    Public Sub RefreshTabFilters_Project_PipelinePerformanceByTeamRoleTab()
        Try
            Dim f As Fields = _cfg.Fields

            '** Load collection data 
            TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLE_FILTER_DATA.TeamRoleID_CACHEITEM = RENNONOR.DataLayer.TeamRole.Get(Nothing, False, False)
            If Not TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLE_FILTER_DATA.TeamRoleID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLE_FILTER_DATA.TeamRoleID_CACHEITEM, False, False)

            ' Each combo gets its own suppressed span around Initialize only; the checks between
            ' spans run with events enabled.
            WFSV.IsSuppressEvents = True

            '** Initialise listbox controls
            f.Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox.Initialize(
                   TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLE_FILTER_DATA.TeamRoleID_CACHEITEM.Data,
                   TELRAREL.Common.DAL.Silos.TeamRole.Fields.TEAMROLEID,
                   TELRAREL.Common.DAL.Silos.TeamRole.Fields.TEAMROLENAME
                   )

            ' Only the team role combo takes a spawn value, applied once while
            ' Project_PipelinePerformanceByTeamRoleTab_IsInitialised is False and before the two
            ' KPI status combos are loaded.
            WFSV.IsSuppressEvents = False

            '** Set spawn source filter 
            If _cfg.SpawnParameters.Project_PipelinePerformanceByTeamRole_TeamRoleID.HasValue AndAlso Not _cfg.Project_PipelinePerformanceByTeamRoleTab_IsInitialised Then f.Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.Project_PipelinePerformanceByTeamRole_TeamRoleID

            '** Load collection data 
            TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLE_FILTER_DATA.RoleKPIStatusID_CACHEITEM = RENNONOR.DataLayer.KPIStatus.Get(True)
            ' The role list comes from KPIStatus.Get(True) and the in-house list below from
            ' KPIStatus.Get(False); both combos use the same KPISTATUSID and KPISTATUSNAME fields.
            If Not TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLE_FILTER_DATA.RoleKPIStatusID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLE_FILTER_DATA.RoleKPIStatusID_CACHEITEM, False, False)

            WFSV.IsSuppressEvents = True

            '** Initialise listbox controls
            f.Project_PipelinePerformanceByTeamRole_RoleKPIStatusIDFilterComboBox.Initialize(
                   TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLE_FILTER_DATA.RoleKPIStatusID_CACHEITEM.Data,
                   TELRAREL.Common.DAL.Silos.KPIStatus.Fields.KPISTATUSID,
                   TELRAREL.Common.DAL.Silos.KPIStatus.Fields.KPISTATUSNAME
                   )

            WFSV.IsSuppressEvents = False

            '** Load collection data 
            TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLE_FILTER_DATA.InHouseKPIStatusID_CACHEITEM = RENNONOR.DataLayer.KPIStatus.Get(False)
            ' The in-house list is loaded last, so a failure in either earlier load leaves this
            ' combo unchanged.
            If Not TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLE_FILTER_DATA.InHouseKPIStatusID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLE_FILTER_DATA.InHouseKPIStatusID_CACHEITEM, False, False)

            WFSV.IsSuppressEvents = True

            '** Initialise listbox controls
            f.Project_PipelinePerformanceByTeamRole_InHouseKPIStatusIDFilterComboBox.Initialize(
                   TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLE_FILTER_DATA.InHouseKPIStatusID_CACHEITEM.Data,
                   TELRAREL.Common.DAL.Silos.KPIStatus.Fields.KPISTATUSID,
                   TELRAREL.Common.DAL.Silos.KPIStatus.Fields.KPISTATUSNAME
                   )

            WFSV.IsSuppressEvents = False

            f = Nothing

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region " Filter Validation Methods "

    ''' <summary>
    ''' Returns True only when the report date has a value within the picker's MinValue and
    ''' MaxValue, both bounds inclusive: a date equal to MinValue passes, one day before it fails.
    ''' The parent-project checkbox is not checked. RefreshMainFilters uses the result to enable or
    ''' disable the filter button.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        Dim f As Fields = _cfg.Fields

        ' An empty date fails at once, which covers the case where the default date could not be
        ' computed on first load.
        If Not f.ReportDateFilterDatePicker.Value.HasValue Then Return False
        If f.ReportDateFilterDatePicker.Value IsNot Nothing AndAlso f.ReportDateFilterDatePicker.Value < f.ReportDateFilterDatePicker.MinValue Then Return False
        If f.ReportDateFilterDatePicker.Value IsNot Nothing AndAlso f.ReportDateFilterDatePicker.Value > f.ReportDateFilterDatePicker.MaxValue Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Accepts every state of this tab's in-house KPI status combo and always returns True, so any
    ''' selection, including none, is passed to the data layer.
    ''' </summary>
    Public Function Project_PipelinePerformanceTabFilters_IsValid() As Boolean
        Dim f As Fields = _cfg.Fields


        Return True
    End Function

    ''' <summary>
    ''' Always returns True for the team-role tab, whatever its three combos hold.
    ''' </summary>
    Public Function Project_PipelinePerformanceByTeamRoleTabFilters_IsValid() As Boolean
        Dim f As Fields = _cfg.Fields


        Return True
    End Function

#End Region

End Class

End Namespace
