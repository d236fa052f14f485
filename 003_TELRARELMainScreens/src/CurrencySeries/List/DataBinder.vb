' Loads, shows and saves the currency series list screen. Filter combos are filled from the
' currency and exchange rate source lookups, the grid is filled with the series matching the
' selected filters, and edits are written back row by row. Every method works through the shared
' Configuration, whose Fields hold the filter combos and the grid. Grid_Save leaves rows that
' failed to delete or save in the grid's ErrorData, and the next Refresh_Grid merges those rows
' into the freshly loaded data so the user sees each error. A failed lookup is raised as a
' ScreenDataException, which Refresh_Grid turns into an abort-and-close of the screen.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Screens
Imports TELRAREL.Main.Screens.CurrencySeries.List.Fields.Grid_Columns
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers

Namespace CurrencySeries.List
Public Class DataBinder

#Region " Properties "

	''' <summary>
	''' Shared screen configuration, set once by the constructor; every method reads fields, filter
	''' selections and abort state from it.
	''' </summary>
	Dim _cfg As Configuration
	Public Property IsDirty As Boolean = False

#End Region

#Region " Constructor "

	Public Sub New(ByVal configuration As Configuration)

		_cfg = configuration

	End Sub

#End Region

#Region " Main Grid Procs "

	Public Sub Refresh_Grid()

		With _cfg.Fields

			Try

				'Refresh all grid combo fields.
				RefreshGridCombos_Grid()

				'Refresh main grid data.
				RefreshGridCombos_Grid()

				' Series are fetched for the currency and exchange rate source currently selected
				' in the filter combos; a failed fetch is raised as ScreenDataException so the
				' catch below aborts the screen.
				Grid_DATA.CacheItem = RENNONOR.DataLayer.CurrencySeries.Get(.CurrencyIDFilterComboBox.SelectedValue, .ExchangeRateSourceIDFilterComboBox.SelectedValue)
				If Not Grid_DATA.CacheItem.Success Then
					Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)
				End If

				.Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Normal

				Dim dtData As DataTable = Grid_DATA.CacheItem.Data

				' The working columns are added with defaults, so every fetched row starts valid,
				' not deleted, unchanged and without error text; Grid_Save relies on HasChanged
				' and IsDeleted to pick the rows it sends.
				dtData.Columns.Add(New DataColumn(COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				dtData.Columns.Add(New DataColumn(COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dtData.Columns.Add(New DataColumn(COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dtData.Columns.Add(New DataColumn(COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dtData.Columns.Add(New DataColumn(COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				' ErrorData holds the rows that failed in the last Grid_Save, with the grid data's
				' schema cloned there, so ItemArray can be copied across directly.
				If .Grid.ErrorData IsNot Nothing Then

					Dim lstErrorMessages As New List(Of String)
					For Each errDataRow As DataRow In .Grid.ErrorData.Rows

						' Example: an error row with ID 7 that still exists overwrites the fresh
						' row 7 with its failed values and error text; if row 7 is gone, a message
						' is queued instead; an error row with no ID was a new unsaved row and is
						' inserted at the top.
						Dim errorCurrencySeriesID As Integer? = errDataRow.Field(Of Integer?)(CurrencySeriesID.ColumnName)

						If errorCurrencySeriesID IsNot Nothing Then
							Dim thisErrorRows = From row As DataRow In dtData.Rows Where row.Field(Of Integer?)(CurrencySeriesID.ColumnName) = errorCurrencySeriesID Select row
							If Not thisErrorRows.Any Then
								Dim colErrorText As String = errDataRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
								' Only the part of the error text from the first "*" onward is
								' shown.
								lstErrorMessages.Add($"{CurrencySeriesID.ColumnName}: {errorCurrencySeriesID}{vbCrLf}{If(colErrorText.Substring(colErrorText.IndexOf("*"c)) & vbCrLf, "")}")
							Else
								Dim errorDataRow As DataRow = dtData.Rows(dtData.Rows.IndexOf(thisErrorRows(0)))
								errorDataRow.ItemArray = errDataRow.ItemArray
							End If
						Else
							Dim dataRow As DataRow = dtData.NewRow
							dataRow.ItemArray = errDataRow.ItemArray
							dtData.Rows.InsertAt(dataRow, 0)
						End If

					Next

					If lstErrorMessages.Count > 0 Then
						MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. " &
				   $"The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}" + String.Join(vbCrLf, lstErrorMessages.ToArray))
					End If

					' The error button is visible read-only when at least one error row landed on
					' the grid, e.g. 3 errors with 1 missing row gives 3 > 1; with 2 errors whose
					' rows are both missing, 2 > 2 is false and the button is hidden.
					If (.Grid.ErrorData.Rows.Count > lstErrorMessages.Count) Then
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
					End If

					' While errors are shown, the grid blocks inserts and stays dirty, so the
					' failed rows are sent again by the next save.
					.Grid.IsInsertable = False
					.Grid.IsDirty = True

				Else

					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
					.Grid.IsInsertable = True
					.Grid.IsDirty = False

				End If

				' ErrorData is cleared once merged so it is not applied again on the next refresh.
				.Grid.ErrorData = Nothing
				.Grid.RefreshGrid(dtData, Nothing)
				.Grid.ControlPermissions.ApplyPermissionType()

			Catch objCacheItemEx As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(objCacheItemEx, objCacheItemEx.Message, objCacheItemEx.ParameterText, objCacheItemEx.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				' Both catch branches set the abort flag, so any failure above ends in the
				' critical error handler.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End With

	End Sub

	''' <summary>
	''' Loads the lookups for the grid's currency and exchange rate source combo columns, into cache
	''' slots separate from the filter panel's.
	''' </summary>
	Private Sub RefreshGridCombos_Grid()

		With _cfg.Fields

			Grid_DATA.CurrencyID_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, True, Nothing)
			If Not Grid_DATA.CurrencyID_CACHEITEM.Success Then
				Throw New Common.Structures.ScreenDataException(Grid_DATA.CurrencyID_CACHEITEM)
			End If
			.Grid.SetComboData(CurrencyID, Grid_DATA.CurrencyID_CACHEITEM?.Data)

			Grid_DATA.ExchangeRateSourceID_CACHEITEM = RENNONOR.DataLayer.ExchangeRateSource.Get(False)
			If Not Grid_DATA.ExchangeRateSourceID_CACHEITEM.Success Then
				Throw New Common.Structures.ScreenDataException(Grid_DATA.ExchangeRateSourceID_CACHEITEM)
			End If
			.Grid.SetComboData(ExchangeRateSourceID, Grid_DATA.ExchangeRateSourceID_CACHEITEM?.Data)

		End With

	End Sub

#End Region

#Region " Main Filters Procs "

	Public Sub RefreshMainFilters()

		With _cfg.Fields

			' Events are suppressed while the filter combos are cleared and refilled, so their
			' selection changes do not fire handlers.
			Settings.WFSV.IsSuppressEvents = True

			' Selections are cleared only before the screen is initialised; later calls keep the
			' user's filter.
			If Not _cfg.IsInitialised Then
				.CurrencyIDFilterComboBox.SelectedValue = Nothing
				.ExchangeRateSourceIDFilterComboBox.SelectedValue = Nothing
			End If

			FILTER_PANEL_DATA.CurrencyID_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, True, Nothing)
			If Not FILTER_PANEL_DATA.CurrencyID_CACHEITEM.Success Then
				Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.CurrencyID_CACHEITEM)
			End If
			.CurrencyIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CurrencyID_CACHEITEM.Data, Common.DAL.Silos.Currency.Fields.CURRENCYID, Common.DAL.Silos.Currency.Fields.CURRENCYCODE)

			FILTER_PANEL_DATA.ExchangeRateSourceID_CACHEITEM = RENNONOR.DataLayer.ExchangeRateSource.Get(False)
			If Not FILTER_PANEL_DATA.ExchangeRateSourceID_CACHEITEM.Success Then
				Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ExchangeRateSourceID_CACHEITEM)
			End If
			.ExchangeRateSourceIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ExchangeRateSourceID_CACHEITEM.Data, Common.DAL.Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCEID, Common.DAL.Silos.ExchangeRateSource.Fields.EXCHANGERATESOURCENAME)

			Settings.WFSV.IsSuppressEvents = False

			' Filters_IsValid returns True in every case, so the filter button is always shown.
			If _cfg.DataBinder.Filters_IsValid Then
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Normal
			Else
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
			End If

		End With

	End Sub

	Public Function Filters_IsValid() As Boolean

		With _cfg.Fields

			Return True

		End With

	End Function

#End Region

#Region " Main Grid SaveOrExpire Procs "

	Public Function Grid_Save() As Boolean

		With _cfg.Fields

			'Save data.
			If .Grid.IsDirty Then

				' Counts are reset so ErrorCount and SuccessCount reflect only this save.
				.Grid.ResetCounts()

				'Process deletes.
				Dim query = From deletedRow _
							In .Grid.Data _
							Where deletedRow.Field(Of Boolean?)(COLUMN_ISDELETED.ColumnName) = True _
							Select deletedRow

				' Deletes run before saves; a row marked deleted is never saved, since the changes
				' query requires IsDeleted to be False.
				For Each deleteRow In query

					Dim resultDelete As ProcResult = RENNONOR.DataLayer.CurrencySeries.Delete(deleteRow.Field(Of Integer?)(Common.DAL.Silos.CurrencySeries.Fields.CURRENCYSERIESID))

					If Not resultDelete.Success Then
						' Validation failures are only shown on the row; other failures are also
						' logged.
						If resultDelete.IsNotValidation Then MainForm.LogScreenProcResultError(resultDelete)
						deleteRow.SetField(COLUMN_ERRORTEXT.ColumnName, resultDelete.UserErrorMessage)
						deleteRow.SetField(COLUMN_ERRORFLAG.ColumnName, True)
						' The first failure creates ErrorData as an empty copy of the grid schema;
						' each failed row is then imported with its error flag and text for
						' Refresh_Grid to merge back.
						If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
						.Grid.ErrorData.ImportRow(deleteRow)
						.Grid.ErrorCount += 1
					Else
						.Grid.SuccessCount += 1
					End If

				Next

				'Process changes.
				Dim queryChanged = From changedRow _
								   In .Grid.Data _
								   Where ((changedRow.Field(Of Boolean?)(COLUMN_HASCHANGED.ColumnName) = True) And (changedRow.Field(Of Boolean?)(COLUMN_ISDELETED.ColumnName) = Not True)) _
								   Select changedRow

				For Each changedRow In queryChanged

					Dim result As ProcResult = RENNONOR.DataLayer.CurrencySeries.Save(changedRow.Field(Of Integer?)(Common.DAL.Silos.CurrencySeries.Fields.CURRENCYID),
																				  changedRow.Field(Of Integer?)(Common.DAL.Silos.CurrencySeries.Fields.CURRENCYSERIESID),
																				  changedRow.Field(Of String)(Common.DAL.Silos.CurrencySeries.Fields.CURRENCYSERIESNAME),
																				  changedRow.Field(Of Integer?)(Common.DAL.Silos.CurrencySeries.Fields.EXCHANGERATESOURCEID))

					If Not result.Success Then
						If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
						changedRow.SetField(COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
						changedRow.SetField(COLUMN_ERRORFLAG.ColumnName, True)
						If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
						.Grid.ErrorData.ImportRow(changedRow)
						.Grid.ErrorCount += 1
					Else
						.Grid.SuccessCount += 1
					End If

				Next

			End If

			' Returned whether or not anything was dirty; nothing is sent when the grid is clean.
			Return .Grid.IsSuccess

		End With

	End Function

#End Region

End Class
End Namespace
