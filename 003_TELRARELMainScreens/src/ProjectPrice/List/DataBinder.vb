' Loads and saves the data behind a project-price list screen. RefreshMainFilters fills the four
' filter combos and uses Filters_IsValid to enable or disable the filter button. Refresh_Grid
' loads the grid's lookup combos, fetches price rows for the current filter selections, adds
' bookkeeping columns, and merges back any rows that failed in the last Grid_Save. Grid_Save sends
' deletions and then edits to the data layer, and collects each failed row into the grid's
' ErrorData, which the next Refresh_Grid displays and then clears. Data-load failures raise
' ScreenDataException; Refresh_Grid turns it into an abort-and-close of the screen.
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures

Namespace ProjectPrice.List

	Public Class DataBinder
		''' <summary>
		''' Gives access to the screen's fields, spawn parameters, initialisation state and abort
		''' handling, which every method here reads through it.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Property IsDirty As Boolean = False

		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration
		End Sub

		''' <summary>
		''' Rebuilds the grid from the data layer. It must run after Grid_Save so that failed rows
		''' come back with their errors.
		''' </summary>
		Public Sub Refresh_Grid()
			Dim screenFields As Fields = _cfg.Fields

			Try
				'Populate combos and NULL check combos we inserted for when we display that they have invalid values
				RefreshGridCombos_Grid()

				RefreshGridCombos_Grid()
				' Fetches price rows for the current selections of the four filter combos. A
				' failed result is thrown so the Catch below aborts the screen.
				Grid_DATA.CacheItem = Helpers.RENNONOR.DataLayer.ProjectPrice.Get(calendarYear:=screenFields.CalendarYearFilterComboBox.SelectedValue,
				currencyID:=screenFields.CurrencyIDFilterComboBox.SelectedValue,
				projectComplexityID:=screenFields.ProjectComplexityIDFilterComboBox.SelectedValue,
				projectTypeID:=screenFields.ProjectTypeIDFilterComboBox.SelectedValue,
				activeFlag:=False)
				If Grid_DATA.CacheItem.Success = False Then
					Throw New ScreenDataException(Grid_DATA.CacheItem)
				End If

				screenFields.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

				Dim dt As DataTable = Grid_DATA.CacheItem.Data

				' Each bookkeeping column is added only when missing, because
				' DataColumnCollection.Add throws on a duplicate name. The defaults give every
				' loaded row ISVALID True, the other flags False and an empty ERRORTEXT.
				If dt.Columns.Contains(Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_ISVALID.ColumnName) = False Then
					dt.Columns.Add(New DataColumn With {.ColumnName = Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, .DataType = GetType(Boolean), .DefaultValue = True})
				End If

				If dt.Columns.Contains(Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False Then
					dt.Columns.Add(New DataColumn With {.ColumnName = Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, .DataType = GetType(Boolean), .DefaultValue = False})
				End If

				If dt.Columns.Contains(Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = False Then
					dt.Columns.Add(New DataColumn With {.ColumnName = Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, .DataType = GetType(Boolean), .DefaultValue = False})
				End If

				If dt.Columns.Contains(Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName) = False Then
					dt.Columns.Add(New DataColumn With {.ColumnName = Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, .DataType = GetType(Boolean), .DefaultValue = False})
				End If

				If dt.Columns.Contains(Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName) = False Then
					dt.Columns.Add(New DataColumn With {.ColumnName = Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, .DataType = GetType(String), .DefaultValue = ""})
				End If

				'Show rows on the grid that have errors on save
				If screenFields.Grid.ErrorData IsNot Nothing Then
					' Collects a description of each failed row whose ID is no longer in the
					' reloaded data, so all of them can be reported in one message box.
					Dim rowsNoLongerOnGrid As New List(Of String)

					' ErrorData rows carry the user's values plus the error flag and text stamped
					' by Grid_Save.
					For Each row As DataRow In screenFields.Grid.ErrorData.Rows
						Dim screenPrimaryKey_projectPriceID As Integer?

						'Set the key field
						screenPrimaryKey_projectPriceID = row.Field(Of Integer?)(Screens.ProjectPrice.List.Fields.Grid_Columns.ProjectPriceID.ColumnName)

						'If the key value is set then it is already a row in the grid. Update that row
						If screenPrimaryKey_projectPriceID IsNot Nothing Then
							' The comparison is on nullable integers, so a grid row with a Nothing
							' ID yields Nothing and is never matched.
							Dim r = From gRow As DataRow In dt.Rows
									Where gRow.Field(Of Integer?)(Screens.ProjectPrice.List.Fields.Grid_Columns.ProjectPriceID.ColumnName) = screenPrimaryKey_projectPriceID
									Select gRow

							If r.Any = False Then
								'Command has created a row that does not exist any more in the grid data - e.g. created a new record then deleted it using another part of screen 
								Dim err As String = row.Field(Of String)(Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
								' Keeps the error text from its first asterisk onward, under a
								' line naming the ID.
								rowsNoLongerOnGrid.Add($"{Screens.ProjectPrice.List.Fields.Grid_Columns.ProjectPriceID.ColumnName}: {screenPrimaryKey_projectPriceID}{vbNewLine}{err.Substring(err.IndexOf("*"c))}{vbNewLine}" & "")
							Else
								Dim sourceRowIndex = dt.Rows.IndexOf(r(0))
								' Overwrites the freshly loaded row with the failed row's values,
								' so the user's edits and error flags show again. ItemArray is
								' assigned by position, so ErrorData's columns must line up with
								' dt's columns in the same order.
								dt.Rows(sourceRowIndex).ItemArray = row.ItemArray
							End If


						Else
							'Otherwise insert at the top of the grid
							Dim newRow = dt.NewRow()
							newRow.ItemArray = row.ItemArray
							' A row without an ID was never stored, so it has no row to match; it
							' goes at index 0 so it appears first.
							dt.Rows.InsertAt(newRow, 0)
						End If
					Next

					If rowsNoLongerOnGrid.Count > 0 Then
						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, rowsNoLongerOnGrid.ToArray())}")
					End If


					'Not all rows are visible on grid (due to deleted by user), show the View Errors button
					If screenFields.Grid.ErrorData.Rows.Count > rowsNoLongerOnGrid.Count Then
						' The error button shows while at least one error row is on the grid. For
						' example, 3 error rows with 1 missing gives 3 > 1, so it is visible; 2
						' error rows with both missing gives 2 > 2, which is false, so it is
						' disabled.
						Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
					Else
						Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If

					' Error rows keep their HASCHANGED and ISDELETED values, so the grid stays
					' dirty with inserts blocked and the next Grid_Save resubmits them.
					screenFields.Grid.IsInsertable = False
					screenFields.Grid.IsDirty = True
				Else

					Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

					'Set the Manage_insert Flag to True if no Error_data
					screenFields.Grid.IsInsertable = True
					' With no pending errors, the reloaded data matches the store, so the grid
					' starts clean and accepts new rows.
					screenFields.Grid.IsDirty = False
				End If

				'Clear error grid data
				screenFields.Grid.ErrorData = Nothing

				'Pass the datatable to the grid
				screenFields.Grid.RefreshGrid(dt)

				'Apply the permissions to any changes that were applied
				screenFields.Grid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				' Passes the parameter text and the user-facing message carried by the exception
				' on to the abort handling.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Runs in Finally, so the critical-error handler is called whichever Catch set the
				' abort flag.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Loads the lookup lists for the grid's four combo columns. Each result is checked before
		''' SetComboData, and a failure throws to the caller.
		''' </summary>
		Private Sub RefreshGridCombos_Grid()
			Dim screenFields As Fields = _cfg.Fields




			'Populate combos and NULL check combos we inserted for when we display that they have invalid values


			Grid_DATA.CalendarYear_CACHEITEM = Helpers.RENNONOR.DataLayer.CalendarYear.Get(isSelect:=True,
			activeOnly:=False,
			requiresAdminUserOrHasGroup:=False,
			forMaintScreen:=False,
			adhoc:=False,
			excludeQuote:=False,
			isManageable:=True)
			If Grid_DATA.CalendarYear_CACHEITEM.Success = False Then
				Throw New ScreenDataException(Grid_DATA.CalendarYear_CACHEITEM)
			End If
			screenFields.Grid.SetComboData(Screens.ProjectPrice.List.Fields.Grid_Columns.CalendarYear, Grid_DATA.CalendarYear_CACHEITEM?.Data)


			Grid_DATA.ProjectTypeID_CACHEITEM = Helpers.RENNONOR.DataLayer.ProjectType_SimpleList.Get(activeFlag:=False,
			projectPoolID:=Nothing,
			projectTypeID:=Nothing,
			requireAllBusPoolManager:=False)
			If Grid_DATA.ProjectTypeID_CACHEITEM.Success = False Then
				Throw New ScreenDataException(Grid_DATA.ProjectTypeID_CACHEITEM)
			End If
			screenFields.Grid.SetComboData(Screens.ProjectPrice.List.Fields.Grid_Columns.ProjectTypeID, Grid_DATA.ProjectTypeID_CACHEITEM?.Data)


			Grid_DATA.ProjectComplexityID_CACHEITEM = Helpers.RENNONOR.DataLayer.ProjectComplexity.Get(projectComplexityID:=Nothing)
			If Grid_DATA.ProjectComplexityID_CACHEITEM.Success = False Then
				Throw New ScreenDataException(Grid_DATA.ProjectComplexityID_CACHEITEM)
			End If
			screenFields.Grid.SetComboData(Screens.ProjectPrice.List.Fields.Grid_Columns.ProjectComplexityID, Grid_DATA.ProjectComplexityID_CACHEITEM?.Data)


			Grid_DATA.CurrencyID_CACHEITEM = Helpers.RENNONOR.DataLayer.Currency.Get(currencyID:=Nothing,
			isSelect:=False,
			requiresAdminUserOrHasGroup:=False,
			topNumber:=Nothing)
			If Grid_DATA.CurrencyID_CACHEITEM.Success = False Then
				Throw New ScreenDataException(Grid_DATA.CurrencyID_CACHEITEM)
			End If
			screenFields.Grid.SetComboData(Screens.ProjectPrice.List.Fields.Grid_Columns.CurrencyID, Grid_DATA.CurrencyID_CACHEITEM?.Data)

		End Sub

		Public Sub RefreshMainFilters()
			Dim screenFields As Fields = _cfg.Fields

			WFSV.IsSuppressEvents = True

			'Set the last used filter as selected rather than the first value
			If _cfg.IsInitialised = False Then
				'Set to blank before refresh
				screenFields.CalendarYearFilterComboBox.SelectedValue = Nothing
				screenFields.ProjectTypeIDFilterComboBox.SelectedValue = Nothing
				screenFields.ProjectComplexityIDFilterComboBox.SelectedValue = Nothing
				screenFields.CurrencyIDFilterComboBox.SelectedValue = Nothing
			End If

			FILTER_PANEL_DATA.CalendarYear_CACHEITEM = Helpers.RENNONOR.DataLayer.CalendarYear.Get(isSelect:=True,
			activeOnly:=False,
			requiresAdminUserOrHasGroup:=False,
			forMaintScreen:=False,
			adhoc:=False,
			excludeQuote:=False,
			isManageable:=True)
			If FILTER_PANEL_DATA.CalendarYear_CACHEITEM.Success = False Then
				Throw New ScreenDataException(FILTER_PANEL_DATA.CalendarYear_CACHEITEM)
			End If
			' The calendar-year combo uses the same column for both its value and its displayed
			' text.
			screenFields.CalendarYearFilterComboBox.Initialize(FILTER_PANEL_DATA.CalendarYear_CACHEITEM.Data, Common.DAL.Silos.CalendarYear.Fields.CALENDARYEAR, Common.DAL.Silos.CalendarYear.Fields.CALENDARYEAR)
			' Only on first load, and only for the calendar year, the last-used value is restored
			' from the session unless a spawn call value was supplied. The result is then written
			' back so the session matches the screen.
			If _cfg.IsInitialised = False Then
				'Get the spawning values. If not set then get the last used filter value
				If _cfg.SpawnParameters.HasSpawnCallValue = False Then screenFields.CalendarYearFilterComboBox.SelectedValue = Helpers.FilterAutoPopulateHelper.CalendarYear

				'Set the current filter value back to the session
				Helpers.FilterAutoPopulateHelper.CalendarYear = screenFields.CalendarYearFilterComboBox.SelectedValue
			End If

			FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM = Helpers.RENNONOR.DataLayer.ProjectType_SimpleList.Get(activeFlag:=False,
			projectPoolID:=Nothing,
			projectTypeID:=Nothing,
			requireAllBusPoolManager:=False)
			If FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM.Success = False Then
				Throw New ScreenDataException(FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM)
			End If
			' Project types are shown by code but selected by ID. The complexity and currency
			' combos below follow the same pattern with name and code.
			screenFields.ProjectTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProjectTypeID_CACHEITEM.Data, Common.DAL.Silos.ProjectType_SimpleList.Fields.PROJECTTYPEID, Common.DAL.Silos.ProjectType_SimpleList.Fields.PROJECTTYPECODE)


			FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM = Helpers.RENNONOR.DataLayer.ProjectComplexity.Get(projectComplexityID:=Nothing)
			If FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM.Success = False Then
				Throw New ScreenDataException(FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM)
			End If
			screenFields.ProjectComplexityIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProjectComplexityID_CACHEITEM.Data, Common.DAL.Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYID, Common.DAL.Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYNAME)


			FILTER_PANEL_DATA.CurrencyID_CACHEITEM = Helpers.RENNONOR.DataLayer.Currency.Get(currencyID:=Nothing,
			isSelect:=False,
			requiresAdminUserOrHasGroup:=False,
			topNumber:=Nothing)
			If FILTER_PANEL_DATA.CurrencyID_CACHEITEM.Success = False Then
				Throw New ScreenDataException(FILTER_PANEL_DATA.CurrencyID_CACHEITEM)
			End If
			screenFields.CurrencyIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CurrencyID_CACHEITEM.Data, Common.DAL.Silos.Currency.Fields.CURRENCYID, Common.DAL.Silos.Currency.Fields.CURRENCYCODE)


			WFSV.IsSuppressEvents = False

			'Filters have changed, check if Filters Are Valid - sets whether the filter button will be enabled
			If _cfg.DataBinder.Filters_IsValid Then
				' The button state is set through the modal permission layer rather than on the
				' control directly.
				screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
			Else
				screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
			End If
		End Sub

		''' <summary>
		''' Only the calendar year is required. For example, with a year chosen and the other three
		''' filters blank, this returns True.
		''' </summary>
		Public Function Filters_IsValid() As Boolean
			Dim screenFields As Fields = _cfg.Fields

			If screenFields.CalendarYearFilterComboBox.SelectedValue Is Nothing Then
				Return False
			Else

				Return True
			End If
		End Function

		''' <summary>
		''' Deletes are sent before saves. Each failure is logged unless it is a validation failure,
		''' then stamped on its row and copied into ErrorData. When the grid is not dirty, nothing
		''' is sent and the counts are not reset.
		''' </summary>
		Public Function Grid_Save() As Boolean
			Dim screenFields As Fields = _cfg.Fields

			Dim result As Common.DAL.Framework.ProcResult

			If screenFields.Grid.IsDirty Then
				screenFields.Grid.ResetCounts()

				' A Boolean? compared with True yields Nothing when the flag is Nothing, so only
				' rows explicitly flagged True are deleted.
				For Each deletedRow In From changedRow In screenFields.Grid.Data Where changedRow.Field(Of Boolean?)(Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = True Select changedRow
					result = Helpers.RENNONOR.DataLayer.ProjectPrice.Delete(projectPriceID:=deletedRow.Field(Of Integer?)(Common.DAL.Silos.ProjectPrice.Fields.PROJECTPRICEID))

					If result.Success = False Then

						' Validation failures are only shown on the row. Other failures are also
						' logged.
						If result.IsNotValidation Then
							MainForm.LogScreenProcResultError(result)
						End If


						deletedRow.SetField(Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage())
						deletedRow.SetField(Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

						' Clone copies only the schema, so ErrorData is created once per save with
						' the grid's columns. ImportRow then copies each failed row's values into
						' it.
						If screenFields.Grid.ErrorData Is Nothing Then screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone
						screenFields.Grid.ErrorData.ImportRow(deletedRow)

						screenFields.Grid.ErrorCount += 1
					Else

						screenFields.Grid.SuccessCount += 1
					End If
				Next


				' Rows flagged deleted are excluded, so a row is never saved after its delete.
				' Rows whose ISDELETED is Nothing are excluded too, because the comparison yields
				' Nothing.
				For Each changedRow In From status In screenFields.Grid.Data
								   Where status.Field(Of Boolean?)(Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True _
								   AndAlso status.Field(Of Boolean?)(Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False
								   Select status

					' Every key and the price go as nullable values taken straight from the row. A
					' row added on the grid has no ProjectPriceID yet.
					result = Helpers.RENNONOR.DataLayer.ProjectPrice.Save(calendarYear:=changedRow.Field(Of Integer?)(Common.DAL.Silos.ProjectPrice.Fields.CALENDARYEAR),
					currencyID:=changedRow.Field(Of Integer?)(Common.DAL.Silos.ProjectPrice.Fields.CURRENCYID),
					projectComplexityID:=changedRow.Field(Of Integer?)(Common.DAL.Silos.ProjectPrice.Fields.PROJECTCOMPLEXITYID),
					projectPriceID:=changedRow.Field(Of Integer?)(Common.DAL.Silos.ProjectPrice.Fields.PROJECTPRICEID),
					projectTypeID:=changedRow.Field(Of Integer?)(Common.DAL.Silos.ProjectPrice.Fields.PROJECTTYPEID),
					standardPrice:=changedRow.Field(Of Decimal?)(Common.DAL.Silos.ProjectPrice.Fields.STANDARDPRICE))

					If result.Success = False Then

						If result.IsNotValidation Then
							MainForm.LogScreenProcResultError(result)
						End If


						changedRow.SetField(Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage())
						changedRow.SetField(Screens.ProjectPrice.List.Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

						If screenFields.Grid.ErrorData Is Nothing Then screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone
						screenFields.Grid.ErrorData.ImportRow(changedRow)

						screenFields.Grid.ErrorCount += 1
					Else

						screenFields.Grid.SuccessCount += 1
					End If
				Next
			End If


			' The result comes from the grid's counts set above; on a non-dirty grid it reflects
			' whatever the counts already held.
			Return screenFields.Grid.IsSuccess
		End Function
	End Class
End Namespace
