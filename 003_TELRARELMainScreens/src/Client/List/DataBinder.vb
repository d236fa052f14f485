' Loads the client list screen's grid and filter panel from the data layer and checks that at
' least one filter is set. Refresh_Grid fetches client rows using the current filter values,
' appends status columns, merges back any rows held in the grid's error data, then rebinds the
' grid. RefreshMainFilters clears the filters on first load, reloads each filter combo's lookup
' list while events are suppressed, and shows the filter button according to Filters_IsValid. A
' failed data-layer result becomes a ScreenDataException. When Refresh_Grid fails, it flags the
' configuration to abort and close, and the main form's critical-error handler then runs.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports WFSC = RalnoRo.WinForms.Security
Namespace Client.List
''' <summary>
''' Keeps only the screen configuration; its IsDirty property is separate from the grid's own
''' IsDirty, which Refresh_Grid sets.
''' </summary>
Public Class DataBinder

#Region "Private Members"
	Private ReadOnly _cfg As Configuration
#End Region

#Region "Properties"
	Public Property IsDirty As Boolean = False
#End Region

#Region "Constructor"
	Public Sub New(configuration As Configuration)
		_cfg = configuration
	End Sub
#End Region

#Region "Public Methods"

#Region "Grid"
	''' <summary>
	''' The result is the freshly fetched table, overlaid with the user's pending error rows, so
	''' that unsaved edits and their error messages survive a refresh.
	''' </summary>
	Public Sub Refresh_Grid()
		With _cfg.Fields
			Try
				'Get the data
				Grid_DATA.CacheItem = _
					RENNONOR.DataLayer.Client_List.Get(
						CStr(.DBSearchTextFilterTextBox.Value),
						.AdminUIDFilterComboBox.SelectedValue, .AffiliationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .SalespersonUIDFilterComboBox.SelectedValue, .TaxContactUIDFilterComboBox.SelectedValue,
						.IsActiveFilterCheckBox.IsChecked)

				'Check for success
				If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

				'Handle runtime grid permissions
				.Grid.ControlPermissions.RuntimePermissionType = _
					WFSC.PermissionType.Visible

				'Get the result dataset
				Dim result As DataTable = Grid_DATA.CacheItem.Data

				'Add extra columns to the datatable
				result.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				' Each fetched row starts valid, not deleted, unchanged, unflagged and with empty
				' error text; only rows merged from the error data carry other values.
				result.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				result.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				result.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				result.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				'Add the 'invalid data' back in. 
				If Not .Grid.ErrorData Is Nothing Then
					' Collects a description of each error row whose client no longer appears in
					' the fresh results, so the user can be told why it vanished.
					Dim MissingRows As New List(Of String)
					'Get invalid data...
					For Each row As DataRow In .Grid.ErrorData.Rows
						'discover if the row exists in the result datatable yet...
						Dim pkh As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.ClientID.ColumnName)
						' A row with a client ID is an edit to an existing record, so it is
						' matched against the fresh data by that ID.
						If pkh.HasValue Then
							Dim result2 = From row2 As DataRow In result.Rows
										  Where row2.Field(Of Integer?)(Fields.Grid_Columns.ClientID.ColumnName) = pkh
										  Select row2
							If Not result2.Any Then
								' Missing row
								Dim ErrorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
								' Keeps the error text from the first asterisk onward, so "x*Name
								' required" becomes "*Name required".
								MissingRows.Add($"{Fields.Grid_Columns.ClientID.ColumnName}: {pkh}{vbNewLine}{ErrorText.Substring(ErrorText.IndexOf("*"c)) & vbNewLine}")
							Else
								' Copies the error row's values over the fetched row in column
								' order, which relies on the error data having the same column
								' layout as the result.
								result.Rows(result.Rows.IndexOf(result2(0))).ItemArray = row.ItemArray
							End If
						Else
							'If the references to the record are null, then the user is trying to create a record
							Dim row2 As DataRow = result.NewRow()
							' A row without a client ID is a record the user was creating; it is
							' inserted at the top of the grid.
							row2.ItemArray = row.ItemArray
							result.Rows.InsertAt(row2, 0)
						End If
					Next

					' Show a warning to the user that some rows dont exist
					If MissingRows.Count > 0 Then
						MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, MissingRows.ToArray())}", False)
					End If

					'Check if there is still any invalid data		
					If .Grid.ErrorData.Rows.Count > MissingRows.Count Then
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WFSC.PermissionType.SoftReadOnly
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WFSC.PermissionType.InvisibleAndDisabled
					End If

					'Mark the grid as dirty
					.Grid.IsDirty = True

				Else

					'Hide the error datacolumn
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WFSC.PermissionType.InvisibleAndDisabled

					'Mark the grid as clean
					.Grid.IsDirty = False

				End If

				'Blank the error data
				.Grid.ErrorData = Nothing

				'Refresh the grid
				.Grid.RefreshGrid(result)

				'Apply runtime permissions
				.Grid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				' ScreenDataException carries the parameter text and user-facing message from the
				' failed data call, and these are passed through to the abort.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Runs after either catch path, so the critical-error screen appears whenever an
				' abort has been flagged.
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End With
	End Sub
#End Region

#Region "Filters"
	Public Sub RefreshMainFilters()

		With _cfg.Fields

			' Events are suppressed while the values and lists below are set, and the Finally
			' restores them even if a load throws.
			WFSV.IsSuppressEvents = True
			Try

			'Initialise
			If Not _cfg.IsInitialised Then

				' Only on first load are all filters cleared; later calls keep the user's choices
				' while the lists reload.
				.DBSearchTextFilterTextBox.Value = Nothing
				.OfficeIDFilterComboBox.SelectedValue = Nothing
				.AffiliationIDFilterComboBox.SelectedValue = Nothing
				.TaxContactUIDFilterComboBox.SelectedValue = Nothing
				.AdminUIDFilterComboBox.SelectedValue = Nothing
				.SalespersonUIDFilterComboBox.SelectedValue = Nothing
				.IsActiveFilterCheckBox.IsChecked = False

			End If

			'OfficeID filter 
			FILTER_PANEL_DATA.OfficeID_CACHEITEM = RENNONOR.DataLayer.Office_SimpleList.Get(Nothing)
			If Not FILTER_PANEL_DATA.OfficeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.OfficeID_CACHEITEM)
			.OfficeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OfficeID_CACHEITEM.Data,
															DAL.Silos.Office_SimpleList.Fields.OFFICEID,
															DAL.Silos.Office_SimpleList.Fields.OFFICENAME)

			'Affiliation filter
			FILTER_PANEL_DATA.AffiliationID_CACHEITEM = RENNONOR.DataLayer.Affiliation.Get(False)
			If Not FILTER_PANEL_DATA.AffiliationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AffiliationID_CACHEITEM)
			.AffiliationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AffiliationID_CACHEITEM.Data, DAL.Silos.Affiliation.Fields.AFFILIATIONID, DAL.Silos.Affiliation.Fields.AFFILIATIONNAME)

			'TaxContactUIDFilter
			FILTER_PANEL_DATA.TaxContactUID_CACHEITEM = RENNONOR.DataLayer.DBUser_TeamRole.Get(False, False, True)
			If Not FILTER_PANEL_DATA.TaxContactUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.TaxContactUID_CACHEITEM)
			.TaxContactUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TaxContactUID_CACHEITEM.Data, DAL.Silos.DBUser_TeamRole.Fields.DBUSERID, DAL.Silos.DBUser_TeamRole.Fields.DISPLAYNAME)

			'AdminUIDFilter
			FILTER_PANEL_DATA.AdminUID_CACHEITEM = RENNONOR.DataLayer.DBUser_TeamRole.Get(True, False, False)
			If Not FILTER_PANEL_DATA.AdminUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AdminUID_CACHEITEM)
			.AdminUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AdminUID_CACHEITEM.Data, DAL.Silos.DBUser_TeamRole.Fields.DBUSERID, DAL.Silos.DBUser_TeamRole.Fields.DISPLAYNAME)

			'SalespersonUIDFilter
			FILTER_PANEL_DATA.SalespersonUID_CACHEITEM = RENNONOR.DataLayer.DBUser_TeamRole.Get(False, True, False)
			If Not FILTER_PANEL_DATA.SalespersonUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SalespersonUID_CACHEITEM)
			.SalespersonUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SalespersonUID_CACHEITEM.Data, DAL.Silos.DBUser_TeamRole.Fields.DBUSERID, DAL.Silos.DBUser_TeamRole.Fields.DISPLAYNAME)

			'ActiveFilter
			If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
				.IsActiveFilterCheckBox.IsChecked = True
			End If

			Finally
				WFSV.IsSuppressEvents = False
			End Try


			'Handle runtime permissions
			If _cfg.DataBinder.Filters_IsValid Then
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WFSC.PermissionType.Visible
			Else
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WFSC.PermissionType.InvisibleAndDisabled
			End If

		End With
	End Sub
#End Region

#Region "Validation"
	''' <summary>
	''' Validity currently rests only on whether any filter is selected.
	''' </summary>
	Public Function Filters_IsValid() As Boolean
		With _cfg.Fields
			If Not Filters_IsSelected() Then Return False
			Return True
		End With
	End Function

	Public Function Filters_IsSelected() As Boolean
		With _cfg.Fields
			' The label is cleared first, so that a valid selection removes any earlier warning.
			.Filter_ValidationLabel.Caption = ""
			If Not .DBSearchTextFilterTextBox.Value Is Nothing Then Return True
			If .OfficeIDFilterComboBox.SelectedValue.HasValue Then Return True
			If .AffiliationIDFilterComboBox.SelectedValue.HasValue Then Return True
			If .TaxContactUIDFilterComboBox.SelectedValue.HasValue Then Return True
			If .AdminUIDFilterComboBox.SelectedValue.HasValue Then Return True
			If .SalespersonUIDFilterComboBox.SelectedValue.HasValue Then Return True
			' An unchecked Active box counts as a selection, so the default state (Active checked,
			' everything else empty) is invalid and sets the warning.
			If Not .IsActiveFilterCheckBox.IsChecked Then Return True
			.Filter_ValidationLabel.Caption = "Please select at least one filter"
			Return False
		End With
	End Function
#End Region

#End Region

End Class
End Namespace
