' Loads and binds the data behind a tax return list screen. It fills the filter combo boxes from
' data-layer lookups, queries the grid rows using the current filter selections, and merges any
' pending per-row error data back into the freshly loaded rows. All methods reach controls through
' the Fields of the shared Configuration. Data-layer failures raise ScreenDataException, which
' Refresh_Grid turns into an abort-and-close on the configuration. Refresh_Grid reads the combo
' selections that RefreshMainFilters initialises.
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Settings
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace TaxReturn.List
	Public Class DataBinder
		''' <summary>
		''' Shared screen configuration, giving access to Fields, abort state, spawn parameters and
		''' this DataBinder.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		Public Property IsDirty As Boolean = False
		Public Sub New(configuration As Configuration)
			_cfg = configuration
		End Sub
		''' <summary>
		''' Fetches rows for the current filters, adds the grid's bookkeeping columns, reapplies any
		''' held error rows, then rebinds the grid and applies permissions.
		''' </summary>
		Public Sub Refresh_Grid()
			Dim flds As Fields = _cfg.Fields
			Try
				Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxReturn_List.Get(flds.TaxYearFilterComboBox.SelectedValue, flds.ClientID, flds.FrontLoaderUIDFilterComboBox.SelectedValue, flds.TaxReturnTypeIDFilterComboBox.SelectedValue, flds.FilterTaxReturnStatusIDFilterComboBox.SelectedValue, flds.SalesPersonUIDFilterComboBox.SelectedValue, flds.OfficeIDFilterComboBox.SelectedValue)
				' An unsuccessful result is thrown so the catch below routes it to
				' SetAbortAndClose with the cache item's details.
				If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)
				flds.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Modify
				Dim d As DataTable = Grid_DATA.CacheItem.Data
				' Every fetched row starts valid, not deleted, unchanged, with no error and empty
				' error text. The error rows copied in below use ItemArray, which assigns by
				' column position, so their layout must match this one.
				d.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				d.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				d.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				d.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				d.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
				' ErrorData, when set, holds error rows kept from before this reload, and they are
				' merged into the new result here.
				If flds.Grid.ErrorData IsNot Nothing Then
					Dim noneRowErrors As New List(Of String)
					For Each rowErrorsRow As DataRow In flds.Grid.ErrorData.Rows
						' A row with a TaxReturnID is matched to an existing record, and a row
						' without one is treated as a new, unsaved row.
						Dim taxReturnID As Integer? = rowErrorsRow.Field(Of Integer?)(Fields.Grid_Columns.TaxReturnID.ColumnName)
						If taxReturnID.HasValue Then
							Dim newTarget As IEnumerable(Of DataRow) = From row As DataRow In d.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxReturnID.ColumnName) = taxReturnID Select row
							If Not newTarget.Any Then
								Dim errorText As String = rowErrorsRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
								' Keeps the error text from the first "*" onward. For example,
								' "Row 3 *Name required" becomes "*Name required" under the
								' TaxReturnID line.
								noneRowErrors.Add($"{Fields.Grid_Columns.TaxReturnID.ColumnName}: {taxReturnID}{vbNewLine}{If(errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine, "")}")
							Else
								' Overwrites the matching reloaded row with all values from the
								' error row, so the erroring values and error columns reappear in
								' place.
								d.Rows(d.Rows.IndexOf(newTarget(0))).ItemArray = rowErrorsRow.ItemArray
							End If
						Else
							' ID-less rows have no counterpart in the query result, so they are
							' added to the top of the grid.
							Dim newRow As DataRow = d.NewRow
							newRow.ItemArray = rowErrorsRow.ItemArray
							d.Rows.InsertAt(newRow, 0)
						End If
					Next
					If noneRowErrors.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, noneRowErrors.ToArray)}", False)
					' Enables the error button when at least one error row landed on the grid,
					' with ID-less rows counting as landed. For example, 3 error rows with 1
					' unmatched gives 3 > 1, so the button is enabled. If both of 2 rows are
					' unmatched, 2 > 2 fails and the button is disabled.
					If flds.Grid.ErrorData.Rows.Count > noneRowErrors.Count Then
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If
					' The grid now carries reapplied error rows, so it is flagged dirty. A clean
					' reload clears the flag in the Else branch.
					flds.Grid.IsDirty = True
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					flds.Grid.IsDirty = False
				End If
				' Clears ErrorData so the next refresh does not apply the same errors again.
				flds.Grid.ErrorData = Nothing
				flds.Grid.RefreshGrid(d)
				flds.Grid.ControlPermissions.ApplyPermissionType()
			Catch dex As ScreenDataException
				_cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Escalates to a critical screen error whenever the abort flag is set after this
				' refresh, including when it was set by the catch blocks above.
				If _cfg.IsAbortAndClose() Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
		''' <summary>
		''' Loads every filter lookup and binds it to its combo box, applying first-time defaults,
		''' then sets the filter button permission.
		''' </summary>
		Public Sub RefreshMainFilters()
			Dim flds As Fields = _cfg.Fields
			' Suppresses events so clearing selections and Initialize calls do not fire change
			' handlers. The Finally restores events even when a ScreenDataException propagates to
			' the caller, since it is not caught here.
			WFSV.IsSuppressEvents = True
			Try
			' Only on first load, so later refreshes keep the user's current filter selections.
			If Not _cfg.IsInitialised Then
				'Initialise Form Main Filters
				flds.FilterTaxReturnStatusIDFilterComboBox.SelectedValue = Nothing
				flds.ClientID = Nothing
				flds.TaxYearFilterComboBox.SelectedValue = Nothing
				flds.TaxReturnTypeIDFilterComboBox.SelectedValue = Nothing
				flds.OfficeIDFilterComboBox.SelectedValue = Nothing
				flds.FrontLoaderUIDFilterComboBox.SelectedValue = Nothing
				flds.SalesPersonUIDFilterComboBox.SelectedValue = Nothing
			End If
			Filter_Panel_Data.FilterTaxReturnStatusID_CACHEITEM = RENNONOR.DataLayer.TaxReturnStatus.Get()
			If Not Filter_Panel_Data.FilterTaxReturnStatusID_CACHEITEM.Success Then Throw New ScreenDataException(Filter_Panel_Data.FilterTaxReturnStatusID_CACHEITEM, False, False)
			flds.FilterTaxReturnStatusIDFilterComboBox.Initialize(Filter_Panel_Data.FilterTaxReturnStatusID_CACHEITEM.Data, DAL.Silos.TaxReturnStatus.Fields.TAXRETURNSTATUSID, DAL.Silos.TaxReturnStatus.Fields.TAXRETURNSTATUSNAME)
			' Without a spawn value, the status filter defaults to -1 on first load. With one, the
			' client filter comes from the spawn parameters instead.
			If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
				flds.FilterTaxReturnStatusIDFilterComboBox.SelectedValue = -1
			End If
			If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
				flds.ClientID = _cfg.SpawnParameters.ClientID
			End If
			Filter_Panel_Data.TaxYear_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(False, True, True, True, False, False, False, Nothing, False, False, Nothing)
			If Not Filter_Panel_Data.TaxYear_CACHEITEM.Success Then Throw New ScreenDataException(Filter_Panel_Data.TaxYear_CACHEITEM, False, False)
			flds.TaxYearFilterComboBox.Initialize(Filter_Panel_Data.TaxYear_CACHEITEM.Data, DAL.Silos.CalendarYear.Fields.CALENDARYEAR, DAL.Silos.CalendarYear.Fields.CALENDARYEAR)
			Filter_Panel_Data.TaxReturnTypeID_CACHEITEM = RENNONOR.DataLayer.TaxReturnType.Get()
			If Not Filter_Panel_Data.TaxReturnTypeID_CACHEITEM.Success Then Throw New ScreenDataException(Filter_Panel_Data.TaxReturnTypeID_CACHEITEM, False, False)
			flds.TaxReturnTypeIDFilterComboBox.Initialize(Filter_Panel_Data.TaxReturnTypeID_CACHEITEM.Data, DAL.Silos.TaxReturnType.Fields.TAXRETURNTYPEID, DAL.Silos.TaxReturnType.Fields.TAXRETURNTYPEFULLNAME)
			Filter_Panel_Data.OfficeID_CACHEITEM = RENNONOR.DataLayer.Office_SimpleList.Get(Nothing)
			If Not Filter_Panel_Data.OfficeID_CACHEITEM.Success Then Throw New ScreenDataException(Filter_Panel_Data.OfficeID_CACHEITEM, False, False)
			flds.OfficeIDFilterComboBox.Initialize(Filter_Panel_Data.OfficeID_CACHEITEM.Data, DAL.Silos.Office_SimpleList.Fields.OFFICEID, DAL.Silos.Office_SimpleList.Fields.OFFICENAME)
			Filter_Panel_Data.FrontLoaderUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, False)
			If Not Filter_Panel_Data.FrontLoaderUID_CACHEITEM.Success Then Throw New ScreenDataException(Filter_Panel_Data.FrontLoaderUID_CACHEITEM, False, False)
			flds.FrontLoaderUIDFilterComboBox.Initialize(Filter_Panel_Data.FrontLoaderUID_CACHEITEM.Data, DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
			Filter_Panel_Data.SalesPersonUID_CACHEITEM = RENNONOR.DataLayer.DBUser_TeamRole.Get(False, True, False)
			If Not Filter_Panel_Data.SalesPersonUID_CACHEITEM.Success Then Throw New ScreenDataException(Filter_Panel_Data.SalesPersonUID_CACHEITEM, False, False)
			flds.SalesPersonUIDFilterComboBox.Initialize(Filter_Panel_Data.SalesPersonUID_CACHEITEM.Data, DAL.Silos.DBUser_TeamRole.Fields.DBUSERID, DAL.Silos.DBUser_TeamRole.Fields.DISPLAYNAME)
			' Runs after ClientID may have been set from the spawn parameters, so the selector
			' shows that client's name.
			ClientIDFilterSelector_SetDisplayValue()
			Finally
				WFSV.IsSuppressEvents = False
			End Try
			' Evaluated after events resume. Filters_IsValid returns True, so the button is given
			' Modify.
			If _cfg.DataBinder.Filters_IsValid Then
				flds.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Modify
			Else
				flds.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
			End If
		End Sub
		Public Function Filters_IsValid() As Boolean
			Dim flds As Fields = _cfg.Fields
			Return True
		End Function
		''' <summary>
		''' Looks up the client by ID and shows its name in the selector. No ID or no matching
		''' client clears the selector.
		''' </summary>
		Public Sub ClientIDFilterSelector_SetDisplayValue()
			Dim flds As Fields = _cfg.Fields
			If flds.ClientID.HasValue Then
				Dim clientName As DAL.Framework.CacheItem = RENNONOR.DataLayer.Client_Search.Get(Nothing, flds.ClientID, False)
				If Not clientName.Success Then Throw New ScreenDataException(clientName, False, False)
				' Guards the Rows(0) read, since an empty result has no first row.
				If Not clientName.IsEmpty Then
					flds.ClientIDFilterSelector.Value = clientName.Data.Rows(0).Field(Of String)(DAL.Silos.Client_Search.Fields.CLIENTNAME)
				Else
					flds.ClientIDFilterSelector.Value = Nothing
				End If
			Else
				flds.ClientIDFilterSelector.Value = Nothing
			End If
		End Sub
	End Class
End Namespace
