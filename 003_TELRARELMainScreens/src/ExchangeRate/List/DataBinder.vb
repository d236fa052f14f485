Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Common
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace ExchangeRate.List

	Public Class DataBinder

		'Declare private variables not exposed outside the class
		Private ReadOnly _cfg As Configuration

		Public Property IsDirty As Boolean = False

#Region "Constructor"

		''' <summary>
		''' Class constructor.
		''' Also sets certain default values in some fields.
		''' </summary>
		''' <param name="configuration">The screen's Configuration object.</param>
		Public Sub New(configuration As Configuration)
			_cfg = configuration
		End Sub

#End Region

#Region "Main Panel Methods"

		''' <summary>
		''' Sets the default field values the first time the screen loads.
		''' </summary>
		Public Sub RefreshControls()

			Dim screenFields = _cfg.Fields
			' Events are suppressed so setting defaults does not fire change handlers. They are
			' turned back on below.
			WFSV.IsSuppressEvents = True

			' Defaults apply only on the first load. A refresh keeps the user's values.
			If Not _cfg.IsInitialised Then
				'set the default field values the first time the record loads for this screen
				'this is not triggered on a spawned screen called after this screen is initialised

				fields_SetDefaults(screenFields)

			End If

			WFSV.IsSuppressEvents = False

			' Loading defaults does not count as a user change.
			IsDirty = False
		End Sub

		''' <summary>
		''' HasExchangeRateImport starts as False on a first load only.
		''' </summary>
		Private Shared Sub fields_SetDefaults(screenFields As Fields)
			screenFields.HasExchangeRateImport = False
		End Sub

		''' <summary>
		''' Sets the initial value for certain controls. 
		''' This is used to restore the screen to the initial state after an undo 
		''' command or when initialising the screen.
		''' </summary>
		''' <remarks>
		''' This method may optionally contain logic to set other controls to their 
		''' initial state.
		''' This method should only contain logic that deals with setting the initial value 
		''' of controls, not data retrieval or setting default values.
		''' </remarks>
		Public Sub SetControlInitialValues()
		End Sub

#End Region

#Region "Grid Methods"

		''' <summary>
		''' Reloads all grid data except the first call from a child screen.
		''' Grid column pick value lists are also reloaded but the pick values selected by the user are not changed.
		''' </summary>
		Public Sub Refresh_Grid()

			Dim screenFields = _cfg.Fields

			Try

				'reload the column drop-down pick values for all columns with drop-downs
				RefreshGridCombos_Grid()

				'reload all grid combos
				RefreshGridCombos_Grid()

				'reload data loaded when the main (filter) screen was first loaded
				'note the filter panel filter fields do not need to be reloaded as access to this method requires a selection
				'(a selection is mandatory for those fields for this screen)
				Grid_DATA.CacheItem = RENNONOR.DataLayer.ExchangeRate.Get(screenFields.CalendarYearFilterComboBox.SelectedValue, screenFields.CurrencyIDFilterComboBox.SelectedValue, screenFields.LastUpdatedDateFromFilterDatePicker.Value, screenFields.FilterExchangeRateSourceIDFilterComboBox.SelectedValue)
				' A failed load throws. The handlers below mark the screen to abort and close.
				If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

				'clear the grid's error flags if there are any
				screenFields.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Granted

				' The helper columns are added to the freshly loaded table because the data layer
				' result does not carry them.
				Dim tbl = Grid_DATA.CacheItem.Data

				'Add a data column used to set whether the row is valid or invalid.
				'(This column is required when there is a row save error and the grid is refreshed).
				tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {
					.DefaultValue = True})

				'Add a data column used to set whether the row is deleted or not.
				'This column is required when the grid is refreshed after a line item is deleted and there is a row save error.
				tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {
					.DefaultValue = False})

				'Add a data column used to set whether or not the value in the row has changed.
				tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {
					.DefaultValue = False})

				'Add a data column used to set whether there's an error with this row.
				'(This column is required when there is a row save error and the grid is refreshed).
				tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {
					.DefaultValue = False})

				'Add a data column used to set the error text for this row (if any).
				'(This column is required when there is a row save error and the grid is refreshed).
				tbl.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {
					.DefaultValue = ""})

				'Restore error settings after the grid is reloaded.
				If screenFields.Grid.ErrorData IsNot Nothing Then

					Dim missingRows As New List(Of String)

					For Each errorRow As DataRow In screenFields.Grid.ErrorData.Rows

						' A null ID marks a row that was never saved. It cannot be matched to a
						' reloaded row and is added back instead.
						Dim keyID = errorRow.Field(Of Integer?)(Fields.Grid_Columns.ExchangeRateID.ColumnName)

						'Find row with this ID in the grid and set its error data and status.
						'If there's a match, update the row with error data.
						'Rows without an ID are new records and are added to the top of the table.

						If keyID IsNot Nothing Then

							'Find matching row in the grid table and update the error data.
							Dim dRows = tbl.Rows.Cast(Of Object).
							Select(Function(row) DirectCast(row, DataRow)).
							Where(Function(row) row.Field(Of Integer?)(Fields.Grid_Columns.ExchangeRateID.ColumnName) =
								keyID).
							Select(Function(row) row)

							' The row may have been deleted or changed elsewhere since the failed
							' save. It is reported to the user instead of restored.
							If Not dRows.Any Then
								'row no longer exists - return message to user
								Dim mText = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
								' Only the text from the first "*" onward is shown, so the stored
								' error text must contain a "*" and must not be null.
								missingRows.Add($"{Fields.Grid_Columns.ExchangeRateID.ColumnName}: {keyID}{vbNewLine}" &
												$"{mText.Substring(mText.IndexOf("*"c))}{vbNewLine}" &
												$"")
								Continue For
							End If

							'update grid row with error
							tbl.Rows(tbl.Rows.IndexOf(dRows(0))).ItemArray = errorRow.ItemArray

						Else
							'add new record that has an error to the top of the table
							'since this row has no ID (it's a new record)
							Dim newRow = tbl.NewRow
							' The ItemArray copy needs ErrorData to have the same columns in the
							' same order as tbl. ErrorData is a clone of the grid data, which
							' includes the five helper columns, so those columns must be added
							' above before this runs.
							newRow.ItemArray = errorRow.ItemArray
							' Each new row goes in at index 0, so several unsaved new rows appear
							' in reverse order of ErrorData.
							tbl.Rows.InsertAt(newRow, 0)
						End If

					Next

					'Group missing error rows and display a message if some row errors can't be re-loaded.
					If missingRows.Count > 0 Then
						Dim fullMessage = "Some row error(s) could not be displayed on the grid as the related grid row no longer exists. " &
										  $"The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}" &
										  "Rows affected:" & vbNewLine & vbNewLine &
										  String.Join(vbNewLine, missingRows.ToArray)
						MessageBoxHelper.ShowOK(fullMessage, False)
					End If

					'If some rows with errors are valid, make the error object button visible
					If screenFields.Grid.ErrorData.Rows.Count > missingRows.Count Then
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					End If

					' While restored error rows are present, inserting is blocked. The grid stays
					' dirty so the next save retries those rows.
					screenFields.Grid.IsInsertable = False
					screenFields.Grid.IsDirty = True

				Else

					'No prior errors. Allow user to insert a new row.
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					' With no pending errors, the reloaded data has no unsaved changes.
					screenFields.Grid.IsInsertable = True
					screenFields.Grid.IsDirty = False

				End If

				' ErrorData is cleared once it has been applied, so a later refresh does not
				' restore the same errors again. Grid_Save rebuilds it from failed rows.
				screenFields.Grid.ErrorData = Nothing

				screenFields.Grid.RefreshGrid(tbl, Nothing)

				'Apply permissions to the grid.
				screenFields.Grid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException

				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally

				' The critical error path runs only when one of the handlers above set the abort
				' flag.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		Private Sub RefreshGridCombos_Grid()

			Dim screenFields = _cfg.Fields

			Grid_DATA.CurrencyID_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, True, Nothing)
			If Not Grid_DATA.CurrencyID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.CurrencyID_CACHEITEM, False, False)
			screenFields.Grid.SetComboData(Fields.Grid_Columns.CurrencyID, Grid_DATA.CurrencyID_CACHEITEM?.Data)

			Grid_DATA.CalendarYear_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(False, False, False, False, True, False, False, Nothing, True, False, Nothing)
			If Not Grid_DATA.CalendarYear_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.CalendarYear_CACHEITEM, False, False)
			screenFields.Grid.SetComboData(Fields.Grid_Columns.CalendarYear, Grid_DATA.CalendarYear_CACHEITEM?.Data)

			Grid_DATA.ExchangeRateSourceID_CACHEITEM = RENNONOR.DataLayer.ExchangeRateSource.Get(False)
			If Not Grid_DATA.ExchangeRateSourceID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.ExchangeRateSourceID_CACHEITEM, False, False)
			screenFields.Grid.SetComboData(Fields.Grid_Columns.ExchangeRateSourceID, Grid_DATA.ExchangeRateSourceID_CACHEITEM?.Data)

			' The treasury source column uses the same source list as the main source column, held
			' in its own cache item.
			Grid_DATA.TreasuryExchangeRateSourceID_CACHEITEM = RENNONOR.DataLayer.ExchangeRateSource.Get(False)
			If Not Grid_DATA.TreasuryExchangeRateSourceID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.TreasuryExchangeRateSourceID_CACHEITEM, False, False)
			screenFields.Grid.SetComboData(Fields.Grid_Columns.TreasuryExchangeRateSourceID, Grid_DATA.TreasuryExchangeRateSourceID_CACHEITEM?.Data)

		End Sub

#End Region

#Region "Filter Panel Methods"

		''' <summary>
		''' Executes data queries to populate the filter panel fields.
		''' </summary>
		Public Sub RefreshMainFilters()

			Dim screenFields = _cfg.Fields
			' Events stay suppressed while the combos are cleared and reloaded, so their change
			' handlers do not run mid-load.
			WFSV.IsSuppressEvents = True

			'Set default field values the first time the screen loads.
			If Not _cfg.IsInitialised Then

				' All filters start empty on first load. The calendar year and date may be filled
				' again below.
				screenFields.CurrencyIDFilterComboBox.SelectedValue = Nothing
				screenFields.CalendarYearFilterComboBox.SelectedValue = Nothing
				screenFields.FilterExchangeRateSourceIDFilterComboBox.SelectedValue = Nothing
				screenFields.LastUpdatedDateFromFilterDatePicker.Value = Nothing

			End If

			'Reload the data that changes between screen loads.
			FILTER_PANEL_DATA.CurrencyID_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, True, Nothing)
			If Not FILTER_PANEL_DATA.CurrencyID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.CurrencyID_CACHEITEM, False, False)
			screenFields.CurrencyIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CurrencyID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.Currency.Fields.CURRENCYID, TELRAREL.Common.DAL.Silos.Currency.Fields.CURRENCYCODE)

			FILTER_PANEL_DATA.CalendarYear_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(False, True, True, False, False, False, False, Nothing, False, False, Nothing)
			If Not FILTER_PANEL_DATA.CalendarYear_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.CalendarYear_CACHEITEM, False, False)
			screenFields.CalendarYearFilterComboBox.Initialize(FILTER_PANEL_DATA.CalendarYear_CACHEITEM.Data, CalendarYear.Fields.CALENDARYEAR, CalendarYear.Fields.CALENDARYEAR)
			' This runs after Initialize so the combo already holds the year list when its value
			' is set.
			If Not _cfg.IsInitialised Then
				'auto populate and save the new autofiltervalue if a value is not already specified
				'(if a screen is spawned and a value is not set by the caller, this code stores the value at that time in autofiltervalue)
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then screenFields.CalendarYearFilterComboBox.SelectedValue = FilterAutoPopulateHelper.CalendarYear
				' The selected value is stored back whether it came from the spawn call or the
				' auto-populate value. Later first loads then start from it.
				FilterAutoPopulateHelper.CalendarYear = screenFields.CalendarYearFilterComboBox.SelectedValue
			End If

			FILTER_PANEL_DATA.FilterExchangeRateSourceID_CACHEITEM = RENNONOR.DataLayer.ExchangeRateSource.Get(False)
			If Not FILTER_PANEL_DATA.FilterExchangeRateSourceID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterExchangeRateSourceID_CACHEITEM, False, False)
			screenFields.FilterExchangeRateSourceIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterExchangeRateSourceID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCEID, TELRAREL.Common.DAL.Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCENAME)

			If Not _cfg.IsInitialised Then
				If _cfg.SpawnParameters.HasSpawnCallValue Then
					' A spawning caller can supply the date filter. Otherwise it stays cleared
					' from above.
					screenFields.LastUpdatedDateFromFilterDatePicker.Value = _cfg.SpawnParameters.LastUpdatedDateFrom
				End If
			End If

			WFSV.IsSuppressEvents = False

			'Enable the Filter button if the filters are valid, disable it if they aren't.
			If _cfg.DataBinder.Filters_IsValid Then
				screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Granted
			Else
				screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
			End If

		End Sub

		Public Function Filters_IsValid() As Boolean

			Dim screenFields = _cfg.Fields

			'At least one filter must be selected.
			'Tests that date filter(s) have values that are in the acceptable range.

			If screenFields.LastUpdatedDateFromFilterDatePicker.Value < screenFields.LastUpdatedDateFromFilterDatePicker.MinValue OrElse
			   screenFields.LastUpdatedDateFromFilterDatePicker.Value > screenFields.LastUpdatedDateFromFilterDatePicker.MaxValue Then Return False

			' The range test runs first. An out-of-range date fails even when other filters are
			' selected.
			If Not Filters_IsSelected() Then Return False

			Return True

		End Function

		Public Function Filters_IsSelected() As Boolean

			Dim screenFields = _cfg.Fields

			' The label is cleared on every call so a previous message does not linger once a
			' filter is chosen.
			screenFields.Filter_ValidationLabel.Caption = ""

			If screenFields.CurrencyIDFilterComboBox.SelectedValue IsNot Nothing Then
				Return True
			ElseIf screenFields.CalendarYearFilterComboBox.SelectedValue IsNot Nothing Then
				Return True
			ElseIf screenFields.FilterExchangeRateSourceIDFilterComboBox.SelectedValue IsNot Nothing Then
				Return True
			ElseIf screenFields.LastUpdatedDateFromFilterDatePicker.Value IsNot Nothing Then
				Return True
			Else
				screenFields.Filter_ValidationLabel.Caption = "Please select at least one filter"
				Return False
			End If

		End Function

#End Region

#Region "Grid Save"

		Public Function Grid_Save() As Boolean

			Dim screenFields = _cfg.Fields

			' When the grid is not dirty nothing is sent, and the current IsSuccess value is
			' returned.
			If screenFields.Grid.IsDirty Then

				' The counts are reset so ErrorCount and SuccessCount reflect only this save.
				screenFields.Grid.ResetCounts()

				'First process all deleted rows, if any.
				'Bad variable name used to avoid conflict with variables below.
				For Each deletedRow As DataRow In (From delRow As DataRow In screenFields.Grid.Data
												   Where delRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)
												   Select delRow)

					Dim result = RENNONOR.DataLayer.ExchangeRate.Delete(deletedRow.Field(Of Integer?)(DAL.Silos.ExchangeRate.Fields.EXCHANGERATEID))
					If Not result.Success Then
						If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
						'If there is an error, add the row to the error table.
						deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
						deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
						'Create the error table if needed.
						If screenFields.Grid.ErrorData Is Nothing Then
							' Clone copies only the table structure, not its rows. ErrorData
							' therefore has matching columns and holds only the rows imported
							' here.
							screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone
						End If
						screenFields.Grid.ErrorData.ImportRow(deletedRow)
						screenFields.Grid.ErrorCount += 1
					Else
						screenFields.Grid.SuccessCount += 1
					End If
				Next

				For Each changedRow As DataRow In (From chgRow As DataRow In screenFields.Grid.Data
												   Where chgRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) _
													   AndAlso Not chgRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)
												   Select chgRow)

					Dim result = RENNONOR.DataLayer.ExchangeRate.Save(
						changedRow.Field(Of Integer?)(DAL.Silos.ExchangeRate.Fields.CALENDARYEAR),
						changedRow.Field(Of Integer?)(DAL.Silos.ExchangeRate.Fields.CURRENCYID),
						changedRow.Field(Of Decimal?)(DAL.Silos.ExchangeRate.Fields.EXCHANGERATE),
						changedRow.Field(Of Integer?)(DAL.Silos.ExchangeRate.Fields.EXCHANGERATEID),
						changedRow.Field(Of Decimal?)(DAL.Silos.ExchangeRate.Fields.TREASURYEXCHANGERATE),
						changedRow.Field(Of Integer?)(DAL.Silos.ExchangeRate.Fields.EXCHANGERATESOURCEID),
						changedRow.Field(Of Integer?)(DAL.Silos.ExchangeRate.Fields.TREASURYEXCHANGERATESOURCEID))

					If Not result.Success Then
						If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
						'If there is an error, add the row to the error table.
						changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
						changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
						'Create the error table if needed.
						If screenFields.Grid.ErrorData Is Nothing Then
							screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone
						End If
						screenFields.Grid.ErrorData.ImportRow(changedRow)
						screenFields.Grid.ErrorCount += 1
					Else
						screenFields.Grid.SuccessCount += 1
					End If
				Next
			End If

			'Return Grid.IsSuccess, which is set to True if all transactions succeeded and False otherwise.
			Return screenFields.Grid.IsSuccess

		End Function

#End Region

	End Class

End Namespace
