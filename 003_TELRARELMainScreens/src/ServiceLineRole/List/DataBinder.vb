' Loads the service line role list screen's filter combos and grid, and saves edited grid rows.
' RefreshMainFilters fills the two filter combo boxes. Refresh_Grid fetches the rows matching the
' selected filter values, adds tracking columns and merges back any rows left in the grid's
' ErrorData. Grid_Save sends changed rows to the data layer and copies each failed row, with its
' error text, into ErrorData. So after a save, a Refresh_Grid call is what shows the failures
' again, and it clears ErrorData once it has merged them.
Imports System.Linq
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.ServiceLineRole
Imports TELRAREL.Common.Helpers

Namespace ServiceLineRole.List
Public Class DataBinder
    ''' <summary>
    ''' Set once in the constructor; gives access to the screen's Fields and to the abort-and-close
    ''' state used by Refresh_Grid.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ' *****************************************
    ' Publics
    ' *****************************************
    Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    Public Sub Refresh_Grid()
        Dim _f As Fields = _cfg.Fields

        Try
            ' The two selected filter values go straight to the data layer. A failed result
            ' becomes a ScreenDataException, which the Catch below turns into an abort of the
            ' screen.
            Grid_DATA.CacheItem = RENNONOR.DataLayer.ServiceLineRole.Get(_f.ServiceLineIDFilterComboBox.SelectedValue, _f.TeamRoleIDFilterComboBox.SelectedValue)
            If Not Grid_DATA.CacheItem.Success Then
                Throw New ScreenDataException(Grid_DATA.CacheItem)
            End If

            _f.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            ' dt is the fetched table itself. The tracking columns added below come after the data
            ' columns, and their defaults mark every fetched row as valid, not deleted, unchanged
            ' and error-free.
            Dim dt As DataTable = Grid_DATA.CacheItem.Data

            ' ***************************************************************************************************************
            ' To maintain a column order preference we need to manually add the custom columns to the filled asset DataTable
            ' ***************************************************************************************************************
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' *********************************************************************
            ' Validate the rows from a Save action don't already exist in the grid
            ' *********************************************************************
            If _f.Grid.ErrorData IsNot Nothing Then
                Dim InvalidRows As New List(Of String)
                For Each errorRow As DataRow In _f.Grid.ErrorData.Rows
                    ' An error row with an ID is an existing record that failed to save. A row
                    ' with no ID is a new record and goes to the Else branch.
                    Dim rowID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.ServiceLineRoleID.ColumnName)
                    If rowID IsNot Nothing Then
                        ' No match means the fetch no longer returns that record, so its error
                        ' cannot be shown in the grid and is reported in a message instead.
                        Dim updateRow As DataRow = (From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.ServiceLineRoleID.ColumnName) = rowID Select row).FirstOrDefault()
                        If updateRow Is Nothing Then
                            Dim message As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' Drops any text before the first '*'. A message with no '*' makes
                            ' Substring throw, and the general Catch handles that.
                            message = message.Substring(message.IndexOf("*"c))

                            InvalidRows.Add($"{Fields.Grid_Columns.ServiceLineRoleID.ColumnName}: {rowID}{vbNewLine}{message}{vbNewLine}")
                        Else
                            Dim index As Integer = dt.Rows.IndexOf(updateRow)
                            ' Replaces the fetched values with the failed edit, including its
                            ' error flag and text. This works because ErrorData is a clone of the
                            ' grid table, so its column layout matches dt.
                            dt.Rows(index).ItemArray = errorRow.ItemArray
                        End If
                    Else
                        Dim newRow As DataRow = dt.NewRow()
                        newRow.ItemArray = errorRow.ItemArray
                        ' Failed new rows are put at the top of the grid.
                        dt.Rows.InsertAt(newRow, 0)
                    End If
                Next

                If InvalidRows.Count > 0 Then
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, InvalidRows.ToArray)}")
                End If

                ' For example, 3 error rows with 1 missing leaves 2 shown, so the error button
                ' column is visible but read-only. If all error rows are missing, the column is
                ' hidden.
                If _f.Grid.ErrorData.Rows.Count > InvalidRows.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                End If

                ' Marks the grid dirty so the failed rows that were merged back are sent again on
                ' the next save.
                _f.Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                _f.Grid.IsDirty = False
            End If
            ' Cleared so the same errors are merged only once.
            _f.Grid.ErrorData = Nothing

            _f.Grid.RefreshGrid(dt, Nothing)
            _f.Grid.ControlPermissions.ApplyPermissionType()
        Catch _ex As ScreenDataException
            _cfg.SetAbortAndClose(_ex, _ex.Message, _ex.ParameterText, _ex.UserErrorMessage)
        Catch _ex As Exception
            _cfg.SetAbortAndClose(_ex)
        Finally
            ' Runs after either Catch; the critical-error screen is shown only when an abort was
            ' flagged.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub RefreshMainFilters()
        Dim _f As Fields = _cfg.Fields

        ' Suppressed while the combos are cleared and reloaded. The Finally turns this back off
        ' even if a load throws.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
        Try
        ' Selections are cleared only before the screen is initialised; later refreshes keep what
        ' the user chose.
        If Not _cfg.IsInitialised() Then
            _f.ServiceLineIDFilterComboBox.SelectedValue = Nothing
            _f.TeamRoleIDFilterComboBox.SelectedValue = Nothing
        End If

        FILTER_PANEL_DATA.ServiceLineID_CACHEITEM = RENNONOR.DataLayer.ServiceLine.Get(False)
        If Not FILTER_PANEL_DATA.ServiceLineID_CACHEITEM.Success Then
            ' Not caught here, so the exception goes to the caller, and the button permission
            ' below is not set.
            Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceLineID_CACHEITEM, False, False)
        End If
        _f.ServiceLineIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceLineID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.ServiceLine.Fields.SERVICELINEID, TELRAREL.Common.DAL.Silos.ServiceLine.Fields.SERVICELINENAME)

        FILTER_PANEL_DATA.TeamRoleID_CACHEITEM = RENNONOR.DataLayer.TeamRole.Get(Nothing, False, False)
        If Not FILTER_PANEL_DATA.TeamRoleID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.TeamRoleID_CACHEITEM, False, False)
        End If
        _f.TeamRoleIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TeamRoleID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.TeamRole.Fields.TEAMROLEID, TELRAREL.Common.DAL.Silos.TeamRole.Fields.TEAMROLENAME)

        Finally
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
        End Try
        ' Filters_IsValid currently returns True in every case, so the filter button ends up
        ' Enabled.
        If _cfg.DataBinder.Filters_IsValid Then
            _f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
            _f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        End If

    End Sub

    Public Function Filters_IsValid() As Boolean
        Dim _f As Fields = _cfg.Fields

        Return True
    End Function

    Public Function Grid_Save() As Boolean
        Dim _f As Fields = _cfg.Fields

        ' When the grid is not dirty, nothing is saved and the counts are not reset; the existing
        ' IsSuccess value is returned.
        If _f.Grid.IsDirty Then
            _f.Grid.ResetCounts()

            ' Only rows flagged as changed and not flagged as deleted are saved. A row whose
            ' changed flag is null fails the Where test and is skipped.
            For Each row As DataRow In (From changedRow As DataRow In _f.Grid.Data
                                        Where changedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso
                                            changedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) <> True
                                        Select changedRow
                                       )
                ' Each row is saved with just its KPI days and its ID, one call per row.
                Dim proc As ProcResult = RENNONOR.DataLayer.ServiceLineRole.Save(row.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.ServiceLineRole.Fields.ROLEKPIDAYS), row.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.ServiceLineRole.Fields.SERVICELINEROLEID))
                If proc.Success Then
                    _f.Grid.SuccessCount += 1
                Else
                    ' Validation failures are not logged; any other failure is logged before its
                    ' error text is written to the row.
                    If proc.IsNotValidation Then
                        MainForm.LogScreenProcResultError(proc)
                    End If
                    row.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, proc.UserErrorMessage())
                    row.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                    If _f.Grid.ErrorData Is Nothing Then
                        ' Created on the first failure. Clone copies only the schema, and
                        ' ImportRow then copies the failed row's values, including the error flag
                        ' and text just set.
                        _f.Grid.ErrorData = _f.Grid.Data.Clone()
                    End If
                    _f.Grid.ErrorData.ImportRow(row)
                    _f.Grid.ErrorCount += 1
                End If
            Next

        End If

        Return _f.Grid.IsSuccess
    End Function

End Class
End Namespace
