' Loads, binds and saves three related grids on the tax return type details screen: the tax return
' types, their tax periods and their income types. Each Refresh method fetches data from the data
' layer and adds grid-only status columns. It then merges any rows left in the grid's ErrorData by
' the previous save back into the new table and binds the result. The child grids read their
' filter controls, which the RefreshTabFilters methods fill and default. The Save methods send
' flagged rows to the data layer and copy failed rows into ErrorData, so the next refresh shows
' them again with their error text.
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Localization
Imports RalnoRo.WinForms.Base

Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.SharedEnums
Imports TELRAREL.Common.Structures

Namespace TaxReturnType.Details
	Public Class DataBinder
        ''' <summary>
        ''' Screen configuration shared by every method here: it exposes the controls through
        ''' Fields, carries the spawn parameters and tab initialised flags, and records the
        ''' abort-and-close state that each Finally block checks.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
		Public Property IsDirty As Boolean = False

		''' <summary>
		''' Keeps the configuration so all later calls work on the same screen's controls and abort
		''' state.
		''' </summary>
		Sub New(configuration As Configuration)
			_cfg = configuration
		End Sub
		''' <summary>
		''' Rebuilds the main tax return type grid. On success, rows that failed the last Grid_Save
		''' are shown again with their error flag and text, and the error button and insert ability
		''' follow whether ErrorData was set. Any failure routes to the screen's abort-and-close
		''' handling.
		''' </summary>
		Public Sub Refresh_Grid()
            With _cfg.Fields
				Try
                    'get the data using the master data function
                    Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxReturnType.Get()

                    'check for errors
                    If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                    'grant runtime permissions if function succeeds
                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

					' Taken straight from the cache item, so the status columns added next go onto
					' that same DataTable.
					Dim gridDT = Grid_DATA.CacheItem.Data

					'add other GRID only columns
					gridDT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					gridDT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridDT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridDT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridDT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

					' ErrorData is only non-null when a save stored failed rows in it. Its rows
					' were imported from a Clone of the grid's Data, so they carry the same
					' columns, including the status columns.
					If Not .Grid.ErrorData Is Nothing Then
                        Dim errorList As New List(Of String)

                        For Each errorRow As DataRow In .Grid.ErrorData.Rows
                            ' The ID tells apart rows that exist in the database from rows that
                            ' were never saved; a null ID means the row was new.
                            Dim TaxReturnTypeID As Int32? = errorRow.Field(Of Int32?)(Fields.Grid_Columns.TaxReturnTypeID.ColumnName)
                            If TaxReturnTypeID.HasValue Then
                                ' Deferred query. A grid row whose ID is null compares as Nothing
                                ' and is treated as no match, so only saved rows with the same ID
                                ' are found.
                                Dim foundRows = From row As DataRow In gridDT.Rows Where row.Field(Of Int32?)(Fields.Grid_Columns.TaxReturnTypeID.ColumnName) = TaxReturnTypeID

								If foundRows.Any Then
									' Positional overwrite of every value, status columns
									' included. This relies on ErrorData and the refreshed table
									' having the same column order. If several rows share the ID,
									' only the first match is replaced.
									gridDT.Rows(gridDT.Rows.IndexOf(foundRows(0))).ItemArray = errorRow.ItemArray
								Else
									' Reached when the failed row's ID is no longer in the fresh
									' data. The message keeps the error text from its first "*"
									' onward, so the save's error text is expected to contain one.
									Dim ErrorText = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    errorList.Add($"{Fields.Grid_Columns.TaxReturnTypeID.ColumnName}: {TaxReturnTypeID}{vbCrLf}{ErrorText.Substring(ErrorText.IndexOf("*"c))}{vbCrLf}" & "")
								End If
							Else
								'this is a new row (i.e. unsaved) that failed validation when it was saved - add it back into the grid
								Dim newRow As DataRow = gridDT.NewRow
								' The copied values include HasChanged and IsDeleted from when the
								' save failed, so the next save picks the row up again.
								newRow.ItemArray = errorRow.ItemArray
								' Inserting at index 0 puts restored new rows at the top in
								' reverse order: error rows A then B end up as B, A.
								gridDT.Rows.InsertAt(newRow, 0)
							End If
                        Next

                        ' A single message lists every orphaned error, one entry per row, so the
                        ' user learns which failures have no grid row to show them on.
                        If errorList.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errorList.ToArray())}")

                        'toggle error button based on distinct number of errors
                        If .Grid.ErrorData.Rows.Count > errorList.Count Then
                            ' Rows.Count minus errorList.Count is the number of error rows that
                            ' did land in the grid. For example, 3 error rows with 1 orphan leaves
                            ' 2 shown, so the button is visible; 2 error rows with 2 orphans
                            ' leaves none, so it is disabled.
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.View
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                        End If

						'set the grid to insertable if there is no global error
                        .Grid.IsInsertable = False

                        'set dirty flag just to be safe
                        .Grid.IsDirty = True
					Else
						'no global / row errors
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                        ' With no pending errors the grid starts clean: the user may add rows, and
                        ' IsDirty is False until an edit sets it.
                        .Grid.IsInsertable = True

                        'set dirty flag
                        .Grid.IsDirty = False
					End If

                    'reset error data
                    .Grid.ErrorData = Nothing

                    'bind grid
                    .Grid.RefreshGrid(gridDT)

                    'refresh grid control permissions after refresh
                    .Grid.ControlPermissions.ApplyPermissionType()
                Catch ex As ScreenDataException
					' ScreenDataException carries the failed cache item's details, so the
					' parameter text and user message reach the abort handling along with the
					' exception.
					_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    ' Any other exception gives only the exception itself to the abort handling.
                    _cfg.SetAbortAndClose(ex)
                Finally
                    ' Runs after either catch and on success. It also fires if the abort flag was
                    ' already set before this call.
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
			End With
		End Sub

		''' <summary>
		''' Same rebuild and error merge as Refresh_Grid for the tax period grid. The fetch is
		''' filtered by the tab's active checkbox and tax return type combo, and the grid's insert
		''' ability is left as it is. IsChecked.Value needs the checkbox to hold a value, which
		''' RefreshTabFilters_TaxReturnTypeTaxPeriodTab sets on first initialisation.
		''' </summary>
		Public Sub Refresh_TaxReturnTypeTaxPeriodGrid()
			With _cfg.Fields
				Try
					'get the data using the master data function
                    TaxReturnTypeTaxPeriodGrid_DATA.CacheItem = RENNONOR.DataLayer.TaxReturnTypeTaxPeriod.Get(IsActive:=.TaxReturnTypeTaxPeriod_IsActiveFilterCheckBox.IsChecked.Value,
                                                                                                    TaxReturnTypeID:=.TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox.SelectedValue)

                    'check for errors
                    If Not TaxReturnTypeTaxPeriodGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(TaxReturnTypeTaxPeriodGrid_DATA.CacheItem)

                    'grant runtime permissions if function succeeds
                    .TaxReturnTypeTaxPeriodGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

					' Status columns go onto the cached table, as in Refresh_Grid, and the error
					' merge below depends on their order matching ErrorData.
					Dim gridDT = TaxReturnTypeTaxPeriodGrid_DATA.CacheItem.Data

					'add other GRID only columns
					gridDT.Columns.Add(New DataColumn(Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					gridDT.Columns.Add(New DataColumn(Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridDT.Columns.Add(New DataColumn(Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridDT.Columns.Add(New DataColumn(Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridDT.Columns.Add(New DataColumn(Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

					' Rows here are matched on the tax period link ID; a null link ID marks a new
					' row and puts it back at the top.
					If Not .TaxReturnTypeTaxPeriodGrid.ErrorData Is Nothing Then
                        Dim errorList As New List(Of String)

                        For Each errorRow As DataRow In .TaxReturnTypeTaxPeriodGrid.ErrorData.Rows
                            Dim TaxReturnTypeTaxPeriodID As Int32? = errorRow.Field(Of Int32?)(Fields.TaxReturnTypeTaxPeriodGrid_Columns.TaxReturnTypeTaxPeriodID.ColumnName)
                            If TaxReturnTypeTaxPeriodID.HasValue Then
                                Dim foundRows = From row As DataRow In gridDT.Rows Where row.Field(Of Int32?)(Fields.TaxReturnTypeTaxPeriodGrid_Columns.TaxReturnTypeTaxPeriodID.ColumnName) = TaxReturnTypeTaxPeriodID

								If foundRows.Any Then
									' Replaces the whole fetched row with the failed version,
									' including its error flag and text.
									gridDT.Rows(gridDT.Rows.IndexOf(foundRows(0))).ItemArray = errorRow.ItemArray
								Else
									Dim ErrorText = errorRow.Field(Of String)(Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    errorList.Add($"{Fields.TaxReturnTypeTaxPeriodGrid_Columns.TaxReturnTypeTaxPeriodID.ColumnName}: {TaxReturnTypeTaxPeriodID}{vbCrLf}{ErrorText.Substring(ErrorText.IndexOf("*"c))}{vbCrLf}" & "")
								End If
							Else
								'this is a new row (i.e. unsaved) that failed validation when it was saved - add it back into the grid
								Dim newRow As DataRow = gridDT.NewRow
								newRow.ItemArray = errorRow.ItemArray
								' New failed rows are shown even if they no longer match the
								' current filter values, because they come from ErrorData and not
								' from the fetch.
								gridDT.Rows.InsertAt(newRow, 0)
							End If
                        Next

                        If errorList.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errorList.ToArray())}")

                        'toggle error button based on distinct number of errors
                        If .TaxReturnTypeTaxPeriodGrid.ErrorData.Rows.Count > errorList.Count Then
                            ' Visible only when at least one error row is shown in the grid, using
                            ' the same count comparison as the main grid.
                            Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.View
                        Else
                            Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                        End If

                        'set dirty flag just to be safe
                        .TaxReturnTypeTaxPeriodGrid.IsDirty = True
					Else
						'no global / row errors
                        Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled

                        'set dirty flag
                        .TaxReturnTypeTaxPeriodGrid.IsDirty = False
					End If

                    'reset error data
                    .TaxReturnTypeTaxPeriodGrid.ErrorData = Nothing

                    'bind grid
                    .TaxReturnTypeTaxPeriodGrid.RefreshGrid(gridDT)

                    'control permissions
                    .TaxReturnTypeTaxPeriodGrid.ControlPermissions.ApplyPermissionType()
                Catch ex As ScreenDataException
					_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
			End With
		End Sub

		''' <summary>
		''' Same rebuild and error merge for the income type grid, filtered by its own active
		''' checkbox and tax return type combo. It relies on
		''' RefreshTabFilters_TaxReturnTypeIncomeTypeTab having given the checkbox a value.
		''' </summary>
		Public Sub Refresh_TaxReturnTypeIncomeTypeGrid()
			With _cfg.Fields
				Try
					'get the data using the master data function
                    TaxReturnTypeIncomeTypeGrid_DATA.CacheItem = RENNONOR.DataLayer.TaxReturnTypeIncomeType.Get(IsActive:=.TaxReturnTypeIncomeType_IsActiveFilterCheckBox.IsChecked.Value,
                                                                                                    TaxReturnTypeID:=.TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox.SelectedValue)

                    'check for errors
                    If Not TaxReturnTypeIncomeTypeGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(TaxReturnTypeIncomeTypeGrid_DATA.CacheItem)

                    'grant runtime permissions if function succeeds
                    .TaxReturnTypeIncomeTypeGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

					' Status columns are appended to the cached table so the grid and the save
					' code can track validity, deletion, changes and errors per row.
					Dim gridDT = TaxReturnTypeIncomeTypeGrid_DATA.CacheItem.Data

					'add other GRID only columns
					gridDT.Columns.Add(New DataColumn(Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					gridDT.Columns.Add(New DataColumn(Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridDT.Columns.Add(New DataColumn(Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridDT.Columns.Add(New DataColumn(Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridDT.Columns.Add(New DataColumn(Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

					' Rows are matched on the income type link ID; a null ID marks a new row that
					' failed to save.
					If Not .TaxReturnTypeIncomeTypeGrid.ErrorData Is Nothing Then
                        Dim errorList As New List(Of String)

                        For Each errorRow As DataRow In .TaxReturnTypeIncomeTypeGrid.ErrorData.Rows
                            Dim TaxReturnTypeIncomeTypeID As Int32? = errorRow.Field(Of Int32?)(Fields.TaxReturnTypeIncomeTypeGrid_Columns.TaxReturnTypeIncomeTypeID.ColumnName)
                            If TaxReturnTypeIncomeTypeID.HasValue Then
                                Dim foundRows = From row As DataRow In gridDT.Rows Where row.Field(Of Int32?)(Fields.TaxReturnTypeIncomeTypeGrid_Columns.TaxReturnTypeIncomeTypeID.ColumnName) = TaxReturnTypeIncomeTypeID

								If foundRows.Any Then
									gridDT.Rows(gridDT.Rows.IndexOf(foundRows(0))).ItemArray = errorRow.ItemArray
								Else
									Dim ErrorText = errorRow.Field(Of String)(Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    errorList.Add($"{Fields.TaxReturnTypeIncomeTypeGrid_Columns.TaxReturnTypeIncomeTypeID.ColumnName}: {TaxReturnTypeIncomeTypeID}{vbCrLf}{ErrorText.Substring(ErrorText.IndexOf("*"c))}{vbCrLf}" & "")
								End If
							Else
								'this is a new row (i.e. unsaved) that failed validation when it was saved - add it back into the grid
								Dim newRow As DataRow = gridDT.NewRow
								newRow.ItemArray = errorRow.ItemArray
								gridDT.Rows.InsertAt(newRow, 0)
							End If
                        Next

                        If errorList.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, errorList.ToArray())}")

                        'toggle error button based on distinct number of errors
                        If .TaxReturnTypeIncomeTypeGrid.ErrorData.Rows.Count > errorList.Count Then
                            Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.View
                        Else
                            Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                        End If

                        'set dirty flag just to be safe
                        .TaxReturnTypeIncomeTypeGrid.IsDirty = True
					Else
						'no global / row errors
                        Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled

                        'set dirty flag
                        .TaxReturnTypeIncomeTypeGrid.IsDirty = False
					End If

                    'reset error data
                    .TaxReturnTypeIncomeTypeGrid.ErrorData = Nothing

                    'bind grid
                    .TaxReturnTypeIncomeTypeGrid.RefreshGrid(gridDT)

                    'control permissions
                    .TaxReturnTypeIncomeTypeGrid.ControlPermissions.ApplyPermissionType()
                Catch ex As ScreenDataException
					_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
			End With
		End Sub


		''' <summary>
		''' Fills the tax period tab's tax return type filter and picks its starting selection. A
		''' spawn parameter is used first, and only while the tab is not yet initialised; otherwise
		''' the first item is selected if nothing is. The active checkbox defaults to checked on
		''' first use, and failures route to abort-and-close like the grid refreshes.
		''' </summary>
		Public Sub RefreshTabFilters_TaxReturnTypeTaxPeriodTab()
			Try
				With _cfg.Fields
                    'refresh combo boxes
                    TAB_TAXRETURNTYPETAXPERIOD_FILTER_DATA.TaxReturnTypeID_CACHEITEM = RENNONOR.DataLayer.TaxReturnType.Get()
                    If Not TAB_TAXRETURNTYPETAXPERIOD_FILTER_DATA.TaxReturnTypeID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_TAXRETURNTYPETAXPERIOD_FILTER_DATA.TaxReturnTypeID_CACHEITEM)

                    'suppress filter re-fresh from kicking in until we are ready
                    WFSV.IsSuppressEvents = True
                    ' The combo binds the full tax return type list, using the ID as the value and
                    ' the full name as the display text.
                    .TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox.Initialize(TAB_TAXRETURNTYPETAXPERIOD_FILTER_DATA.TaxReturnTypeID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.TaxReturnType.Fields.TAXRETURNTYPEID, TELRAREL.Common.DAL.Silos.TaxReturnType.Fields.TAXRETURNTYPEFULLNAME)
					' Cleared before the spawn value and the default selection are set, so those
					' assignments are not suppressed.
					WFSV.IsSuppressEvents = False

					'this if the call has come from another screen with a spawn parameter
					If _cfg.SpawnParameters.TaxReturnTypeTaxPeriod_TaxReturnTypeID.HasValue AndAlso Not _cfg.TaxReturnTypeTaxPeriodTab_IsInitialised Then .TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.TaxReturnTypeTaxPeriod_TaxReturnTypeID

                    'select default combo boxes values - required to default / select first value on new form i.e. nothing selected
                    If Not .TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox.SelectedValue.HasValue Then .TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox.SelectFirstItem()

					' Only on first initialisation; later calls keep the user's checkbox choice.
					If Not _cfg.TaxReturnTypeTaxPeriodTab_IsInitialised Then
						.TaxReturnTypeTaxPeriod_IsActiveFilterCheckBox.IsChecked = True
					End If

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Income type tab version of the filter setup. It has the same steps: fetch the tax return
		''' types, fill the combo with events suppressed, apply a spawn parameter while
		''' uninitialised or else select the first item, and check the active box on first use.
		''' </summary>
		Public Sub RefreshTabFilters_TaxReturnTypeIncomeTypeTab()
			Try
				With _cfg.Fields
                    'refresh combo boxes
                    TAB_TAXRETURNTYPEINCOMETYPE_FILTER_DATA.TaxReturnTypeID_CACHEITEM = RENNONOR.DataLayer.TaxReturnType.Get()
                    If Not TAB_TAXRETURNTYPEINCOMETYPE_FILTER_DATA.TaxReturnTypeID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_TAXRETURNTYPEINCOMETYPE_FILTER_DATA.TaxReturnTypeID_CACHEITEM)

                    'suppress filter re-fresh from kicking in until we are ready
                    WFSV.IsSuppressEvents = True
                    .TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox.Initialize(TAB_TAXRETURNTYPEINCOMETYPE_FILTER_DATA.TaxReturnTypeID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.TaxReturnType.Fields.TAXRETURNTYPEID, TELRAREL.Common.DAL.Silos.TaxReturnType.Fields.TAXRETURNTYPEFULLNAME)
					WFSV.IsSuppressEvents = False

					'this if the call has come from another screen with a spawn parameter
					If _cfg.SpawnParameters.TaxReturnTypeIncomeType_TaxReturnTypeID.HasValue AndAlso Not _cfg.TaxReturnTypeIncomeTypeTab_IsInitialised Then .TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.TaxReturnTypeIncomeType_TaxReturnTypeID

                    'select default combo boxes values - required to default / select first value on new form i.e. nothing selected
                    If Not .TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox.SelectedValue.HasValue Then .TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox.SelectFirstItem()

					' Gives the active checkbox a value on first use, which
					' Refresh_TaxReturnTypeIncomeTypeGrid reads with IsChecked.Value.
					If Not _cfg.TaxReturnTypeIncomeTypeTab_IsInitialised Then
						.TaxReturnTypeIncomeType_IsActiveFilterCheckBox.IsChecked = True
					End If

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


		''' <summary>
		''' Result is True unless the tax return type combo has no selected value. For example, an
		''' empty combo whose SelectFirstItem found nothing yields False.
		''' </summary>
		Public Function TaxReturnTypeTaxPeriodTabFilters_IsValid() As Boolean
			' Assigning to the function name sets the value returned when the function reaches End
			' Function without a Return.
			TaxReturnTypeTaxPeriodTabFilters_IsValid = True

            ' The combo's value is nullable; no selection is the only failing case.
            If Not _cfg.Fields.TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox.SelectedValue.HasValue Then
				Return False
			End If
		End Function

		''' <summary>
		''' Income type tab version: True only when its tax return type filter has a selected value.
		''' </summary>
		Public Function TaxReturnTypeIncomeTypeTabFilters_IsValid() As Boolean
			TaxReturnTypeIncomeTypeTabFilters_IsValid = True

            If Not _cfg.Fields.TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox.SelectedValue.HasValue Then
				Return False
			End If
		End Function


		''' <summary>
		''' Sends the main grid's pending changes to the data layer and returns the grid's
		''' IsSuccess. Deletes run first, then saves of changed rows that are not deleted. Each
		''' failure marks the row and copies it into ErrorData for Refresh_Grid to merge back.
		''' </summary>
		Public Function Grid_Save() As Boolean
            With _cfg.Fields
				' A grid that is not dirty makes no calls and does not reset its counts, so
				' IsSuccess reflects whatever counts it already holds.
				If .Grid.IsDirty Then
					' Success and error counts start fresh for this save pass.
					.Grid.ResetCounts()

					'iterate deleted rows
					For Each deletedRow As DataRow In (From row In .Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select row)
                        ' A row flagged deleted but with a null ID passes Nothing to Delete.
                        Dim procResult = RENNONOR.DataLayer.TaxReturnType.Delete(deletedRow.Field(Of Int32?)(TELRAREL.Common.DAL.Silos.TaxReturnType.Fields.TAXRETURNTYPEID))
						If procResult.Success Then
							.Grid.SuccessCount += 1
						Else
                            ' Only non-validation failures are logged; validation failures are
                            ' just shown on the row.
                            If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                            deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage)
							deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' ErrorData is created on the first failure as an empty Clone of Data,
                            ' so its schema matches the grid and ImportRow keeps every column.
                            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                            ' ImportRow copies the row with its error flag and text just set,
                            ' which Refresh_Grid later restores by ID or, for new rows, at the
                            ' top.
                            .Grid.ErrorData.ImportRow(deletedRow)
                            .Grid.ErrorCount += 1
						End If
					Next

					' IsDeleted = False excludes rows whose flag is True or null, so a changed row
					' that was also deleted is only handled by the delete loop above.
					For Each changedRow As DataRow In (From row In .Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False Select row)
                        'save
                        Dim procResult = RENNONOR.DataLayer.TaxReturnType.Save(changedRow.Field(Of Int32?)(TELRAREL.Common.DAL.Silos.TaxReturnType.Fields.TAXRETURNTYPEID),
                                                                      changedRow.Field(Of String)(TELRAREL.Common.DAL.Silos.TaxReturnType.Fields.TAXRETURNTYPENAME))
						If procResult.Success Then
							.Grid.SuccessCount += 1
						Else
                            If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                            changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage)
							changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                            .Grid.ErrorData.ImportRow(changedRow)
                            .Grid.ErrorCount += 1
						End If
					Next

				End If
                ' Returned whether or not any save happened.
                Return .Grid.IsSuccess
			End With
		End Function

		''' <summary>
		''' Saves changed, non-deleted tax period rows; this grid's save has no delete pass.
		''' IsActive defaults to False when null, and a new row passes Nothing for its own link ID,
		''' the same state the refresh treats as unsaved. Failures are flagged and copied into
		''' ErrorData as in Grid_Save.
		''' </summary>
		Public Function TaxReturnTypeTaxPeriodGrid_Save() As Boolean
			With _cfg.Fields
				If .TaxReturnTypeTaxPeriodGrid.IsDirty Then
					.TaxReturnTypeTaxPeriodGrid.ResetCounts()

					'changed and not deleted
					For Each changedRow As DataRow In (From row In .TaxReturnTypeTaxPeriodGrid.Data Where row.Field(Of Boolean?)(Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso row.Field(Of Boolean?)(Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ISDELETED.ColumnName) = False Select row)
                        'save
                        Dim procResult = RENNONOR.DataLayer.TaxReturnTypeTaxPeriod.Save(changedRow.Field(Of Boolean?)(TaxReturnTypeTaxPeriod.Fields.ISACTIVE).GetValueOrDefault(),
                                                                             changedRow.Field(Of Int32?)(TaxReturnTypeTaxPeriod.Fields.TAXPERIODID),
                                                                             changedRow.Field(Of Int32?)(TaxReturnTypeTaxPeriod.Fields.TAXRETURNTYPEID),
                                                                             changedRow.Field(Of Int32?)(TaxReturnTypeTaxPeriod.Fields.TAXRETURNTYPETAXPERIODID))
                        ' Each successful save adds to the grid's success count, which IsSuccess
                        ' is read from below.
                        If procResult.Success Then
                            .TaxReturnTypeTaxPeriodGrid.SuccessCount += 1
                        Else
                            If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                            changedRow.SetField(Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage)
                            changedRow.SetField(Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' The first failure creates ErrorData as a schema copy, and later
                            ' failures add to it.
                            If .TaxReturnTypeTaxPeriodGrid.ErrorData Is Nothing Then .TaxReturnTypeTaxPeriodGrid.ErrorData = .TaxReturnTypeTaxPeriodGrid.Data.Clone
                            .TaxReturnTypeTaxPeriodGrid.ErrorData.ImportRow(changedRow)
                            .TaxReturnTypeTaxPeriodGrid.ErrorCount += 1
                        End If
                    Next
				End If
                ' Also returned unchanged when the grid was not dirty.
                Return .TaxReturnTypeTaxPeriodGrid.IsSuccess
			End With
		End Function

		''' <summary>
		''' Income type version of the child grid save: only changed, non-deleted rows are sent. A
		''' null IsActive becomes False, and failed rows are flagged and collected in ErrorData for
		''' the next refresh.
		''' </summary>
		Public Function TaxReturnTypeIncomeTypeGrid_Save() As Boolean
			With _cfg.Fields
				If .TaxReturnTypeIncomeTypeGrid.IsDirty Then
					.TaxReturnTypeIncomeTypeGrid.ResetCounts()

					'changed and not deleted
					For Each changedRow As DataRow In (From row In .TaxReturnTypeIncomeTypeGrid.Data Where row.Field(Of Boolean?)(Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso row.Field(Of Boolean?)(Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ISDELETED.ColumnName) = False Select row)
                        'save
                        Dim procResult = RENNONOR.DataLayer.TaxReturnTypeIncomeType.Save(changedRow.Field(Of Int32?)(TaxReturnTypeIncomeType.Fields.INCOMETYPEID),
                                                                             changedRow.Field(Of Boolean?)(TaxReturnTypeIncomeType.Fields.ISACTIVE).GetValueOrDefault(),
                                                                             changedRow.Field(Of Int32?)(TaxReturnTypeIncomeType.Fields.TAXRETURNTYPEID),
                                                                             changedRow.Field(Of Int32?)(TaxReturnTypeIncomeType.Fields.TAXRETURNTYPEINCOMETYPEID))
                        ' Counts drive IsSuccess; a failure goes to the error branch and is not
                        ' retried here.
                        If procResult.Success Then
                            .TaxReturnTypeIncomeTypeGrid.SuccessCount += 1
                        Else
                            If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                            changedRow.SetField(Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage)
                            changedRow.SetField(Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If .TaxReturnTypeIncomeTypeGrid.ErrorData Is Nothing Then .TaxReturnTypeIncomeTypeGrid.ErrorData = .TaxReturnTypeIncomeTypeGrid.Data.Clone
                            .TaxReturnTypeIncomeTypeGrid.ErrorData.ImportRow(changedRow)
                            .TaxReturnTypeIncomeTypeGrid.ErrorCount += 1
                        End If
                    Next
				End If
                ' The caller gets IsSuccess even if nothing was dirty and no calls were made.
                Return .TaxReturnTypeIncomeTypeGrid.IsSuccess
			End With
		End Function

	End Class
End Namespace
