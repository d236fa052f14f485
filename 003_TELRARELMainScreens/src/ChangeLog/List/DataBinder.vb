' Loads and binds the change-log list screen: the filter combo boxes, the tax return filter text
' and the grid rows. All state lives on the shared configuration's Fields, and failed data-layer
' calls surface as ScreenDataException. RefreshMainFilters fills the filter controls first, with
' events suppressed, and then enables the filter button only if Filters_IsValid passes.
' Refresh_Grid then queries with those filter values and overlays any pending ErrorData rows
' before rebinding. TaxReturnIDFilterSelector_SetDisplayValue turns the numeric TaxReturnID into
' its display name.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace ChangeLog.List
    Public Class DataBinder

        ''' <summary>
        ''' Every method reads and writes controls through this configuration, so the binder holds
        ''' no screen state of its own.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Errors from this method are caught here and turned into an abort-and-close of the
        ''' screen, so callers do not need their own handler.
        ''' </summary>
        Public Sub Refresh_Grid()

            Try

                With _cfg.Fields

                    ' The filter values are passed exactly as the controls hold them. TaxReturnID
                    ' is the only one Filters_IsValid requires.
                    Grid_DATA.CacheItem = RENNONOR.DataLayer.ChangeLog_List.Get(
                        .DateFromFilterDatePicker.Value,
                        .DateToFilterDatePicker.Value,
                        .AddedByUIDFilterComboBox.SelectedValue,
                        .ChangeLogTypeIDFilterComboBox.SelectedValue,
                        .ProcRootIDFilterComboBox.SelectedValue,
                        .TaxReturnID
                        )

                    If Not Grid_DATA.CacheItem.Success Then
                        Throw New ScreenDataException(Grid_DATA.CacheItem)
                    End If

                    With .Grid
                        ' View is the runtime permission of the grid. ApplyPermissionType at the
                        ' end of this block is what makes this and the error-button design
                        ' permission take effect.
                        .ControlPermissions.RuntimePermissionType = PERMISSIONTYPE.VIEW

                        Dim DT As DataTable = Grid_DATA.CacheItem.Data

                        ' These state columns are added to every fetched row with neutral
                        ' defaults: valid, not deleted, unchanged, no error, empty text. They must
                        ' exist before error rows are copied in, because ItemArray assignment maps
                        ' values by column position.
                        DT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        DT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        DT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        DT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        DT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        'Ovo ide istorijski od row 0 - 'insert at' na 0 zbog ljudskog UI-ja
                        'SORT je nesiguran u ovom slucaju...
                        If .ErrorData IsNot Nothing Then

                            Dim unmatched_error_data As New List(Of String)

                            ' Each error row either replaces its matching grid row by ChangeLogID,
                            ' is reported as unmatched, or, when it has no ChangeLogID, is added
                            ' as a new row.
                            For Each ERROR_row As DataRow In .ErrorData.Rows
                                Dim CHANGELOGID As Integer? = ERROR_row.Field(Of Integer?)(Fields.Grid_Columns.ChangeLogID.ColumnName)

                                If CHANGELOGID IsNot Nothing Then
                                    ' Rows are matched on ChangeLogID. Only the first match is
                                    ' used below.
                                    Dim MatchingRows As IEnumerable(Of DataRow) = DT.Rows.Cast(Of Object).Select(Function(row) CType(row, DataRow)) _
                                              .Where(Function(row) row.Field(Of Integer?)(Fields.Grid_Columns.ChangeLogID.ColumnName) = CHANGELOGID).Select(Function(row) row)

                                    If Not MatchingRows.Any Then 'V je zabetonirano da je uvijek jedan rezultat - primary key if u pitanju...
                                        Dim ERRORTEXT As String = ERROR_row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

                                        ' Each unmatched entry lists the ChangeLogID, followed by
                                        ' the error text from its first asterisk onward.
                                        unmatched_error_data.Add($"{Fields.Grid_Columns.ChangeLogID.ColumnName}: {CHANGELOGID}{vbNewLine}{If(ERRORTEXT.Substring(ERRORTEXT.IndexOf("*"c)) & vbNewLine, "")}")
                                        Continue For
                                    Else
                                        ' The whole grid row is overwritten with the error row's
                                        ' values, so the user sees their edited values and error
                                        ' flags instead of the freshly loaded ones.
                                        DT.Rows(DT.Rows.IndexOf(MatchingRows(0))).ItemArray = ERROR_row.ItemArray
                                    End If
                                Else
                                    'INSERT rowova do kraja nema smisla...
                                    Dim new_row As DataRow = DT.NewRow()
                                    new_row.ItemArray = ERROR_row.ItemArray
                                    ' Rows without an ID are inserted at index 0, so they stay at
                                    ' the top of the grid above the loaded data.
                                    DT.Rows.InsertAt(new_row, 0)
                                End If
                            Next

                            If unmatched_error_data.Count > 0 Then
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, unmatched_error_data.ToArray)}")
                            End If

                            ' The error button stays usable only when at least one error row
                            ' actually landed on the grid. For example, 3 error rows with 1
                            ' unmatched gives 3 > 1, so the button is read-only. With 2 rows and
                            ' both unmatched, or with 0 rows, it becomes unavailable.
                            If .ErrorData.Rows.Count > unmatched_error_data.Count Then
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PERMISSIONTYPE.READONLY
                            Else
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PERMISSIONTYPE.UNAVAILABLE
                            End If

                            ' Pending error rows mean the grid holds unsaved edits, so it is
                            ' flagged dirty even if every row was unmatched.
                            .IsDirty = True

                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PERMISSIONTYPE.UNAVAILABLE

                            .IsDirty = False
                        End If

                        ' ErrorData is cleared so that the next refresh does not apply the same
                        ' errors again.
                        .ErrorData = Nothing

                        .RefreshGrid(DT)

                        .ControlPermissions.ApplyPermissionType()

                    End With

                End With

            Catch ex As ScreenDataException
                ' The exception's parameter text and user message are passed along so the abort
                ' can show the specific data-layer failure.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' The flag is checked in Finally, so an abort set by either catch branch, or one
                ' set before this call, raises the critical-error handling.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Exceptions from the data-layer loads are not caught here and propagate to the caller.
        ''' Events stay suppressed when one is thrown before the flag is reset.
        ''' </summary>
        Public Sub RefreshMainFilters()

            With _cfg.Fields

                'Da se ne radi refresh grida
                WFSV.IsSuppressEvents = True

                'Ovo je potrebno tu samo u slucaju inicijalizacije, jer ako se samo refresha sve pozove on selection changed event koji onda to briše
                If Not _cfg.IsInitialised Then
                    ' The filters are reset only before first initialisation. On later calls the
                    ' current user selections are kept.
                    .TaxReturnID = Nothing
                    .ProcRootIDFilterComboBox.SelectedValue = Nothing
                    .ChangeLogTypeIDFilterComboBox.SelectedValue = Nothing
                    .AddedByUIDFilterComboBox.SelectedValue = Nothing
                    .DateFromFilterDatePicker.Value = Nothing
                    .DateToFilterDatePicker.Value = Nothing
                End If

                'Ovo je hack u koliko se pozvao iz nekog drugog procesnog contexta to tu filter za nekog od korisnika koji tamo nisu? Hmmmm
                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' A spawn call can preset the required tax return filter on first load, after
                    ' the reset above has cleared it.
                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                End If

                'ProcRoot ComboBox
                FILTER_PANEL_DATA.ProcRootID_CACHEITEM = RENNONOR.DataLayer.DBChangeLogKey.Get
                If Not FILTER_PANEL_DATA.ProcRootID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ProcRootID_CACHEITEM)
                End If

                ' Each combo box is bound to its cached table with a value column and a display
                ' column. The same pattern is used for change-log types and users.
                .ProcRootIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProcRootID_CACHEITEM.Data, DBChangeLogKey.Fields.PROCROOTID, DBChangeLogKey.Fields.CHANGELOGKEYNAME)

                'ChangeLogTypeID ComboBox
                FILTER_PANEL_DATA.ChangeLogTypeID_CACHEITEM = RENNONOR.DataLayer.ChangeLogType.Get
                If Not FILTER_PANEL_DATA.ChangeLogTypeID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ChangeLogTypeID_CACHEITEM)
                End If

                .ChangeLogTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ChangeLogTypeID_CACHEITEM.Data, ChangeLogType.Fields.CHANGELOGTYPEID, ChangeLogType.Fields.CHANGELOGTYPENAME)

                'UID ComboBox
                FILTER_PANEL_DATA.AddedByUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing)
                If Not FILTER_PANEL_DATA.AddedByUID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.AddedByUID_CACHEITEM)
                End If

                .AddedByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AddedByUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUSERID, DBUser_SimpleList.Fields.DISPLAYNAME)

                'TaxReturnID 
                TaxReturnIDFilterSelector_SetDisplayValue()

                WFSV.IsSuppressEvents = False

                'Dakle samo mijenja permission (disble)
                If _cfg.DataBinder.Filters_IsValid Then
                    ' Only the filter button's modal permission changes here. The grid is not
                    ' refreshed.
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PERMISSIONTYPE.ENABLED
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PERMISSIONTYPE.DISABLED
                End If

            End With

        End Sub

        ''' <summary>
        ''' Returns False at the first failing check. A missing tax return, or either date outside
        ''' its own picker's MinValue..MaxValue range, makes the filter invalid.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            With _cfg.Fields

                If Not .TaxReturnID.HasValue Then 'Ovaj je obavezan
                    Return False
                End If

                'Datetime range checks
                If .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
                    Return False
                End If

                If .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
                    Return False
                End If

                If .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
                    Return False
                End If

                If .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
                    Return False
                End If

            End With

            Return True

        End Function

        ''' <summary>
        ''' The selector is cleared when there is no TaxReturnID or when the lookup returns no rows.
        ''' A failed lookup throws ScreenDataException to the caller.
        ''' </summary>
        Public Sub TaxReturnIDFilterSelector_SetDisplayValue()

            With _cfg.Fields

                If .TaxReturnID.HasValue Then

                    Dim TAXRETURNSEARCH_CACHEITEM As CacheItem = RENNONOR.DataLayer.TaxReturn_Search.Get(.TaxReturnID, Nothing)
                    If Not TAXRETURNSEARCH_CACHEITEM.Success Then
                        Throw New ScreenDataException(TAXRETURNSEARCH_CACHEITEM)
                    End If

                    If Not TAXRETURNSEARCH_CACHEITEM.IsEmpty Then
                        ' Only the first result row is read, taking its full-name column as the
                        ' display text.
                        .TaxReturnIDFilterSelector.Value = TAXRETURNSEARCH_CACHEITEM.Data.Rows(0).Field(Of String)(TaxReturn_Search.Fields.TAXRETURNFULLNAME)
                    Else
                        .TaxReturnIDFilterSelector.Value = Nothing
                    End If

                Else
                    .TaxReturnIDFilterSelector.Value = Nothing
                End If

            End With

        End Sub

    End Class

End Namespace
