' Loads the data for the Blackout Dates list screen. RefreshMainFilters fills the leave-year
' filter from calendar-year data, and Refresh_Grid loads the blackout rows for the chosen year
' into the grid. Before display, Refresh_Grid adds status columns and merges in any error rows the
' grid still holds, so those rows stay visible after a reload. Both methods store their results in
' shared cache fields read elsewhere on the screen. Refresh_Grid records failures on the owning
' Configuration itself, while RefreshMainFilters lets its ScreenDataException propagate to its
' caller.
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Extensions

Imports RalnoRo.WinForms.Helpers

Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DataTables

Namespace TeamLeaveBlackout.List
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' When True, Configuration.Refresh reloads the filters.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#Region "New"
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub
#End Region

#Region "Refresh Grid"
        Public Sub Refresh_Grid()
            Dim screenFields As Fields = _cfg.Fields

            Try

                ' Only the leave-year filter value is passed. An unsuccessful result is raised as
                ' a ScreenDataException and handled by the Catch below.
                Grid_DATA.CacheItem = RENNONOR.DataLayer.TeamLeaveBlackout.Get(Nothing, Nothing, screenFields.FilterLeaveYearFilterComboBox.SelectedValue, Nothing)

                If Grid_DATA.CacheItem.Success = False Then
                    Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
                End If


                screenFields.Grid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWriteDelete

                Dim dt As DataTable = Grid_DATA.CacheItem.Data

                ' Five status columns are added to the loaded table with defaults, so every loaded
                ' row starts valid, not deleted, unchanged and error-free. The error rows merged
                ' below are expected to share this column layout.
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                If screenFields.Grid.ErrorData IsNot Nothing Then
                    Dim missingErrorRows As List(Of String) = New List(Of String)

                    ' Error rows with an ID overwrite the values of the matching loaded row. Rows
                    ' without an ID are inserted at the top. Rows whose ID no longer exists in the
                    ' loaded data are collected for a message.
                    For Each errorRow As DataRow In screenFields.Grid.ErrorData.Rows
                        Dim id As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.TeamLeaveBlackoutID.ColumnName)
                        If id.HasValue Then
                            Dim gridRows As IEnumerable(Of System.Data.DataRow) = (From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.TeamLeaveBlackoutID.ColumnName) = id Select row)
                            If gridRows.Any = False Then
                                Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Each message entry shows the ID and the error text from its
                                ' first '*' onward.
                                missingErrorRows.Add($"{Fields.Grid_Columns.TeamLeaveBlackoutID.ColumnName}: {id}{ControlChars.NewLine}{errorText.Substring(errorText.IndexOf("*"c))}{ControlChars.NewLine}" & "")
                            Else
                                dt.Rows(dt.Rows.IndexOf(gridRows(0))).ItemArray = errorRow.ItemArray
                            End If

                        Else
                            Dim newRow As DataRow = dt.NewRow
                            newRow.ItemArray = errorRow.ItemArray
                            dt.Rows.InsertAt(newRow, 0)

                        End If
                    Next

                    If missingErrorRows.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{ControlChars.NewLine}{ControlChars.NewLine}Rows affected:{ControlChars.NewLine}{ControlChars.NewLine}{String.Join(ControlChars.NewLine, missingErrorRows.ToArray)}", False)
                    End If

                    ' The error button column is shown read-only if at least one error row was
                    ' placed on the grid. For example, 3 error rows with 1 missing gives 3 > 1, so
                    ' the column shows; 2 rows that are both missing gives 2 > 2, which is false,
                    ' so it is denied.
                    If screenFields.Grid.ErrorData.Rows.Count > missingErrorRows.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.AccessDenied
                    End If

                    ' Merged error data marks the grid dirty; a load with no error data clears the
                    ' flag.
                    screenFields.Grid.IsDirty = True

                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.AccessDenied
                    screenFields.Grid.IsDirty = False
                End If
                ' Cleared after merging so the next reload doesn't merge the same errors again.
                screenFields.Grid.ErrorData = Nothing

                'Grid Filtering, Sorting, and Final Data Load
                screenFields.Grid.RefreshGrid(dt, Nothing)

                'Apply Inital Permissions to the Grid
                screenFields.Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' Runs on success too, but reports only when an abort has been recorded, including
                ' one set before this call.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
#End Region

#Region "Refresh Main Filters"
        Public Sub RefreshMainFilters()
            With _cfg.Fields
                ' Events are suppressed so that reloading the combo box doesn't fire its
                ' SelectedValueChanged handler.
                WFSV.IsSuppressEvents = True

                ' The selection is cleared only before the screen is initialised; later reloads
                ' leave it as set.
                If Not _cfg.IsInitialised Then
                    .FilterLeaveYearFilterComboBox.SelectedValue = Nothing
                End If

                FILTER_PANEL_DATA.FilterLeaveYear_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(False, False, False, False, False, True, True, Nothing, False, False, Nothing)
                If Not FILTER_PANEL_DATA.FilterLeaveYear_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.FilterLeaveYear_CACHEITEM, False, False)
                End If
                ' The calendar year serves as both the value and the displayed text.
                .FilterLeaveYearFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterLeaveYear_CACHEITEM.Data, CalendarYear.Fields.CALENDARYEAR, CalendarYear.Fields.CALENDARYEAR)


                WFSV.IsSuppressEvents = False

                'Enable / Disbale the (load) Filter button
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWriteDelete
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                End If
            End With
        End Sub
#End Region

        ''' <summary>
        ''' Returns True without inspecting any filter, so the Filter button is always enabled and
        ''' Refresh always takes its content branch.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            Dim screenFields As Fields = _cfg.Fields


            Return True
        End Function


    End Class
End Namespace
