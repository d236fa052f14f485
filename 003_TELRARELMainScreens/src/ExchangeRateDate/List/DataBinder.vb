' Loads, filters and saves exchange-rate-by-date rows for a list screen, working entirely through
' the Fields held by the shared Configuration. RefreshMainFilters fills the filter combos and sets
' the default date range, and Refresh_Grid then queries rows using those filter values, adds
' bookkeeping columns and re-applies any rows that failed in the last save. Grid_Save sends
' deletes first and then inserts and updates, collecting each failed row into the grid's
' ErrorData. The next Refresh_Grid merges that ErrorData back onto the fresh rows and then clears
' it, so a save is expected to be followed by a refresh.
Imports RalnoRo
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Controls
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.ExchangeRateDate.List.Fields
Imports TELRAREL.Main.Screens.ExchangeRateDate.List.Grid_DATA
Imports TELRAREL.Main.Screens.ExchangeRateDate.List.FILTER_PANEL_DATA


Namespace ExchangeRateDate.List

    ''' <summary>
    ''' Holds no grid data itself; the combo and grid results are stored in Grid_DATA and
    ''' FILTER_PANEL_DATA, and the controls are reached through the configuration.
    ''' </summary>
    Public Class DataBinder

#Region " Local Vars. "

        ''' <summary>
        ''' Shared screen configuration that supplies the controls, the initialisation and spawn
        ''' state, and the abort handling used below.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Set back to False by RefreshControls; nothing else in this class sets it.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#End Region

#Region " Constructor "

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

#End Region

#Region " Refresh All Controls "

        ''' <summary>
        ''' HasExchangeRateDateImport is cleared only before the screen is initialised, so later
        ''' refreshes leave its value alone.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields
                WFSV.IsSuppressEvents = True
                If Not _cfg.IsInitialised Then .HasExchangeRateDateImport = False
                WFSV.IsSuppressEvents = False
                Me.IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

#End Region

#Region " Refresh Grid "

        Public Sub Refresh_Grid()

            With _cfg.Fields

                Try

                    RefreshGridCombos_Grid()
                    RefreshGridCombos_Grid()


                    ' Queries rows with the four current filter values, so RefreshMainFilters must
                    ' have filled and defaulted those controls first.
                    Grid_DATA.CacheItem = RENNONOR.DataLayer.ExchangeRateDate.Get(
                        .CurrencyIDFilterComboBox.SelectedValue,
                        .DateFromFilterDatePicker.Value,
                        .DateToFilterDatePicker.Value,
                        .ExchangeRateSourceIDFilterComboBox.SelectedValue
                        )

                    If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                    .Grid.ControlPermissions.RuntimePermissionType = WinForms.Security.PermissionType.Standard
                    ' Later steps add columns to this table and merge error rows into it before it
                    ' is handed to the grid.
                    Dim dataTable As DataTable = Grid_DATA.CacheItem.Data
                    
                    ' Add additional grid fields.
                    dataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    ' Together with the column added just above, these bookkeeping columns use
                    ' defaults, so every freshly loaded row starts as valid, not deleted,
                    ' unchanged and error-free, and Grid_Save picks up only rows the user later
                    ' flags.
                    dataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' Process the error data.
                    If .Grid.ErrorData IsNot Nothing Then

                        ' Collects one message per failed row whose target row no longer exists,
                        ' so all of them can be reported in a single message box.
                        Dim errorDataDisplayBreaks As New List(Of String)

                        For Each row As DataRow In .Grid.ErrorData.Rows

                            ' What type (update, create, delete) was this row?
                            Dim PrimaryKeyValue = row.Field(Of Integer?)(Grid_Columns.ExchangeRateDateID.ColumnName)

                            ' A row with an ID was an update or a delete of an existing record,
                            ' and a row without one was a failed insert.
                            If PrimaryKeyValue IsNot Nothing Then

                                ' UPDDATE; DELETE.
                                ' Locate the related grid row and copy the error data to the grid.
                                Dim relatedGridRows = From row1 As DataRow In dataTable.Rows
                                                      Where row1.Field(Of Integer?)(Grid_Columns.ExchangeRateDateID.ColumnName) = PrimaryKeyValue
                                                      Select row1
                                ' The ID is missing from the refreshed results, so the error text
                                ' cannot be attached to any row and is only reported.
                                If Not relatedGridRows.Any() Then
                                    ' Failed to find the grid row linked to errored data row in the refreshed grid.
                                    ' This may have been updated or deleted by another user.
                                    Dim errorData As String = row.Field(Of String)(Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Keeps the stored error text from its first "*" onward,
                                    ' prefixed with the ID column name and value.
                                    errorDataDisplayBreaks.Add($"{Grid_Columns.ExchangeRateDateID.ColumnName}: {PrimaryKeyValue}{vbCrLf}{errorData.Substring(errorData.IndexOf("*"c))}{vbCrLf}" & "")
                                Else
                                    ' Replaces the fresh row's values with the failed row's
                                    ' values, flags included. This relies on ErrorData having been
                                    ' cloned from grid data that carries the same columns in the
                                    ' same order.
                                    dataTable.Rows(dataTable.Rows.IndexOf(relatedGridRows(0))).ItemArray = row.ItemArray
                                End If

                            Else

                                ' INSERT.
                                ' Grid is expected to be insertable so add the row.
                                Dim newRow As DataRow = dataTable.NewRow()
                                newRow.ItemArray = row.ItemArray
                                ' Failed inserts go back in at the top of the grid so the user can
                                ' see and fix them.
                                dataTable.Rows.InsertAt(newRow, 0)

                            End If

                        Next

                        ' Display any errored rows that could not be re-applied to the refreshed grid
                        If errorDataDisplayBreaks.Count > 0 Then
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, errorDataDisplayBreaks.ToArray)}")
                        End If

                        ' Show the error button if errors can still be viewed. (Errors hidden related to deleted grid rows that no longer exist).
                        If .Grid.ErrorData.Rows.Count > errorDataDisplayBreaks.Count Then
                            Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly
                        Else
                            Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden
                        End If

                        ' While restored error rows are showing, new rows are blocked, and the
                        ' grid is marked dirty so the next save retries them.
                        .Grid.IsInsertable = False
                        .Grid.IsDirty = True

                    Else

                        Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden
                        .Grid.IsInsertable = True
                        .Grid.IsDirty = False

                    End If

                    ' Cleared after merging so a later refresh does not apply the same errors
                    ' again; Grid_Save rebuilds it when a new failure occurs.
                    .Grid.ErrorData = Nothing
                    .Grid.RefreshGrid(dataTable)
                    .Grid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    ' Failed data-layer results arrive here as ScreenDataException. Either way,
                    ' the Finally block raises the critical screen error once the abort flag is
                    ' set.
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try

            End With


        End Sub

        ''' <summary>
        ''' Reloads the lookup data for the grid's currency and source combo columns; a failed load
        ''' throws, and Refresh_Grid turns that into an abort.
        ''' </summary>
        Private Sub RefreshGridCombos_Grid()

            With _cfg.Fields

                ' Fills the grid's own cache item, separate from the FILTER_PANEL_DATA one loaded
                ' in RefreshMainFilters, although the call is the same.
                Grid_DATA.CurrencyID_CACHEITEM = RENNONOR.DataLayer.Currency.Get(
                    Nothing,
                    False,
                    True
                    )

                If Not Grid_DATA.CurrencyID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.CurrencyID_CACHEITEM)

                .Grid.SetComboData(Grid_Columns.CurrencyID, Grid_DATA.CurrencyID_CACHEITEM?.Data)
                
                Grid_DATA.ExchangeRateSourceID_CACHEITEM = RENNONOR.DataLayer.ExchangeRateSource.Get(False)
                If Not Grid_DATA.ExchangeRateSourceID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.ExchangeRateSourceID_CACHEITEM)
                .Grid.SetComboData(Grid_Columns.ExchangeRateSourceID, Grid_DATA.ExchangeRateSourceID_CACHEITEM?.Data)

            End With

        End Sub

#End Region

#Region " Filters "

        Public Sub RefreshMainFilters()

            With _cfg.Fields

                ' The flag stays set for all of the programmatic control changes below, and the
                ' Finally block resets it even when a load throws.
                WFSV.IsSuppressEvents = True
                Try

                ' On the first load, the filters are cleared before their combos are rebound and
                ' the dates are defaulted.
                If Not _cfg.IsInitialised Then
                    .CurrencyIDFilterComboBox.SelectedValue = Nothing
                    .ExchangeRateSourceIDFilterComboBox.SelectedValue = Nothing
                    .DateFromFilterDatePicker.Value = Nothing
                    .DateToFilterDatePicker.Value = Nothing
                End If

                FILTER_PANEL_DATA.CurrencyID_CACHEITEM = RENNONOR.DataLayer.Currency.Get(
                    Nothing,
                    False,
                    True
                    )

                If Not FILTER_PANEL_DATA.CurrencyID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.CurrencyID_CACHEITEM)

                ' Binds the filter combo to the loaded currency rows using the CURRENCYID and
                ' CURRENCYCODE fields.
                .CurrencyIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CurrencyID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.Currency.Fields.CURRENCYID, TELRAREL.Common.DAL.Silos.Currency.Fields.CURRENCYCODE)
                FILTER_PANEL_DATA.ExchangeRateSourceID_CACHEITEM = RENNONOR.DataLayer.ExchangeRateSource.Get(False)
                If Not FILTER_PANEL_DATA.ExchangeRateSourceID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ExchangeRateSourceID_CACHEITEM)
                .ExchangeRateSourceIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ExchangeRateSourceID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCEID, TELRAREL.Common.DAL.Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCENAME)

                ' Defaults apply only before initialisation and only when no spawn value was
                ' passed in. If SysDate falls in year N, the range becomes the start to the end of
                ' year N-1.
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .DateFromFilterDatePicker.Value = StartOfYear(RENNONOR.SysDate.Value.AddYears(-1))
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .DateToFilterDatePicker.Value = EndOfYear(RENNONOR.SysDate.Value.AddYears(-1))

                Finally
                    ' There is no Catch here, so a ScreenDataException from a failed load
                    ' propagates to the caller after the flag is reset.
                    WFSV.IsSuppressEvents = False
                End Try
                ' The filter button is shown only when both dates lie inside their pickers'
                ' MinValue to MaxValue range.
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Standard
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden
                End If

            End With

        End Sub

        Public Function Filters_IsValid() As Boolean

            With _cfg.Fields

                ' Each date is checked against its own picker's bounds; there is no check that the
                ' From date precedes the To date.
                If .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue OrElse .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then Return False
                If .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue OrElse .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then Return False

            End With

            Return True

        End Function

#End Region

#Region " Save "

        ''' <summary>
        ''' When the grid is not dirty, no data-layer calls are made and the grid's current
        ''' IsSuccess is returned.
        ''' </summary>
        Public Function Grid_Save() As Boolean

            With _cfg.Fields

                With .Grid

                    If .IsDirty Then

                        ' The success and error counts are reset, so they cover only this save.
                        .ResetCounts()

                        ' Delete data rows.
                        For Each deletedRow As DataRow In (From deletedRow1 As DataRow In .Data Where deletedRow1.Field(Of Boolean?)(Grid_Columns.COLUMN_ISDELETED.ColumnName) Select deletedRow1)

                            ' Deletes run before saves, so a row flagged both changed and deleted
                            ' is only deleted, because the second loop skips deleted rows.
                            Dim procResult As ProcResult = RENNONOR.DataLayer.ExchangeRateDate.Delete(
                                deletedRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.ExchangeRateDate.Fields.EXCHANGERATEDATEID)
                                )

                            If Not procResult.Success Then
                                ' Validation failures are not logged; only other failures are
                                ' logged before being shown on the row.
                                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                                deletedRow.SetField(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage())
                                deletedRow.SetField(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                                ' ErrorData is created on the first failure as a structure-only
                                ' Clone of the grid data, so imported rows keep the same column
                                ' layout.
                                If .ErrorData Is Nothing Then .ErrorData = .Data.Clone
                                .ErrorData.ImportRow(deletedRow)
                                .ErrorCount += 1
                            Else
                                .SuccessCount += 1
                            End If

                        Next

                        ' Save INSERT and UPDATE rows.
                        For Each changedRow As DataRow In (From changedRow1 As DataRow In .Data Where changedRow1.Field(Of Boolean?)(Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not changedRow1.Field(Of Boolean?)(Grid_Columns.COLUMN_ISDELETED.ColumnName) Select changedRow1)

                            ' The same call handles inserts and updates. A row whose ID is Nothing
                            ' is the case Refresh_Grid later treats as an insert.
                            Dim procResult As ProcResult = RENNONOR.DataLayer.ExchangeRateDate.Save(
                                changedRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.ExchangeRateDate.Fields.CURRENCYID),
                                changedRow.Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.ExchangeRateDate.Fields.EXCHANGERATE),
                                changedRow.Field(Of Date?)(TELRAREL.Common.DAL.Silos.ExchangeRateDate.Fields.EXCHANGERATEDATE),
                                changedRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.ExchangeRateDate.Fields.EXCHANGERATEDATEID),
                                changedRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.ExchangeRateDate.Fields.EXCHANGERATESOURCEID)
                                )

                            If Not procResult.Success Then
                                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                                changedRow.SetField(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage())
                                changedRow.SetField(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                                ' Failed inserts and updates join any failed deletes in the same
                                ' ErrorData, which the next Refresh_Grid merges back onto the
                                ' grid.
                                If .ErrorData Is Nothing Then .ErrorData = .Data.Clone
                                .ErrorData.ImportRow(changedRow)
                                .ErrorCount += 1
                            Else
                                .SuccessCount += 1
                            End If

                        Next

                    End If

                    ' The result comes from the grid after the counts above have been updated.
                    Return .IsSuccess

                End With

            End With

        End Function

#End Region

    End Class

End Namespace
