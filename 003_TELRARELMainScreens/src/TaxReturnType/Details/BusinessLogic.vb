' Runs the keyboard, grid, filter, validation and save/cancel handling for a screen whose three
' tabs each hold a grid: a main grid of tax return types and two tabs for a chosen type's tax
' periods and income types. Every handler works through the shared Configuration, using Fields for
' controls and DataBinder for loading and saving. A filter change drops that tab's cached data and
' calls its RefreshGrids handler. A grid change stores a per-row valid flag and then recomputes
' control permissions, which decide whether the screen goes modal and whether Save and Cancel
' show. Save writes through the DataBinder, then refreshes either the whole configuration or just
' the failing grid.
Imports RalnoRo.WinForms.Base
Namespace TaxReturnType.Details
	''' <summary>
	''' Holds no state of its own beyond the configuration and the per-instance Static flags in the
	''' RefreshControlPermissions methods. Handlers reach back into themselves through
	''' _cfg.BusinessLogic as well as directly.
	''' </summary>
	Public Class BusinessLogic
		''' <summary>
		''' Set once in the constructor. It is the only route to controls (Fields), data loading and
		''' saving (DataBinder), and the screen-level abort and refresh calls.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		Public Sub New(config As Configuration)
			_cfg = config
		End Sub


		''' <summary>
		''' A tab switch does not refresh a single grid here; it hands the whole job to the
		''' configuration's Refresh.
		''' </summary>
		Friend Sub TabChanged(sender As Object, e As EventArgs)
			_cfg.Refresh()
		End Sub

		''' <summary>
		''' F12 and F11 only move focus to the Save or Cancel button of the selected tab. Alt+S and
		''' Alt+C also run the click handler, but only when that button's current permission is
		''' EnabledAndVisible. Each branch ends with Exit Sub, so one key is handled per call, and
		''' any other key does nothing.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
			Try

				With _cfg

					' Tabs are told apart by the strings "Grid", "TaxReturnTypeTaxPeriod" and
					' "TaxReturnTypeIncomeType", the same names SetScreenTabModalPermissionType
					' compares against, so renaming a tab means changing every one of these
					' literals.
					If e.KeyCode = (Keys.F12) Then
						If .Fields.Tabs.SelectedTab = "Grid" Then
							_cfg.Fields.GridSaveButton.Select()
						End If

						If .Fields.Tabs.SelectedTab = "TaxReturnTypeTaxPeriod" Then
							_cfg.Fields.TaxReturnTypeTaxPeriodSaveButton.Select()
						End If

						If .Fields.Tabs.SelectedTab = "TaxReturnTypeIncomeType" Then
							_cfg.Fields.TaxReturnTypeIncomeTypeSaveButton.Select()
						End If

						Exit Sub
					ElseIf (e.Alt = True And e.KeyCode = Keys.S) Then
						If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
							.Fields.GridSaveButton.Select()
							' The click handler ignores sender and e, so Nothing is passed. It
							' checks the button permission again itself.
							.BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
						End If

						If .Fields.TaxReturnTypeTaxPeriodSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible AndAlso .Fields.Tabs.SelectedTab = "TaxReturnTypeTaxPeriod" Then
							.Fields.TaxReturnTypeTaxPeriodSaveButton.Select()
							.BusinessLogic.TaxReturnTypeTaxPeriodSaveButton_Click(Nothing, Nothing)
						End If

						If .Fields.TaxReturnTypeIncomeTypeSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible AndAlso .Fields.Tabs.SelectedTab = "TaxReturnTypeIncomeType" Then
							.Fields.TaxReturnTypeIncomeTypeSaveButton.Select()
							.BusinessLogic.TaxReturnTypeIncomeTypeSaveButton_Click(Nothing, Nothing)
						End If

						Exit Sub
					ElseIf (e.KeyCode = Keys.F11) Then
						If .Fields.Tabs.SelectedTab = "Grid" Then
							_cfg.Fields.GridCancelButton.Select()
						End If

						If .Fields.Tabs.SelectedTab = "TaxReturnTypeTaxPeriod" Then
							_cfg.Fields.TaxReturnTypeTaxPeriodCancelButton.Select()
						End If

						If .Fields.Tabs.SelectedTab = "TaxReturnTypeIncomeType" Then
							_cfg.Fields.TaxReturnTypeIncomeTypeCancelButton.Select()
						End If

						Exit Sub
					ElseIf (e.Alt = True And e.KeyCode = Keys.C) Then
						If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
							.Fields.GridCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

						If .Fields.TaxReturnTypeTaxPeriodCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible AndAlso .Fields.Tabs.SelectedTab = "TaxReturnTypeTaxPeriod" Then
							.Fields.TaxReturnTypeTaxPeriodCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

						If .Fields.TaxReturnTypeIncomeTypeCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible AndAlso .Fields.Tabs.SelectedTab = "TaxReturnTypeIncomeType" Then
							.Fields.TaxReturnTypeIncomeTypeCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

						Exit Sub
					End If
				End With

			Catch sdex As TELRAREL.Common.Structures.ScreenDataException

				' A ScreenDataException passes its message, parameter text and user message on to
				' the abort call; any other exception is passed alone.
				_cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage, , , )

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				' The Finally also runs when nothing was thrown, so an abort flag already set on
				' the configuration is reported to ScreenCriticalError here as well.
				If _cfg.IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)

			End Try
		End Sub
		''' <summary>
		''' Creates the grid on first use, then reloads it only when the screen is not yet
		''' initialised, the grid reports IsDirty, or Grid_DATA is not valid. Unlike the other two
		''' tabs, this one has no filter test and no tally guard.
		''' </summary>
		Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

			With _cfg

				If Not .Fields.Grid.IsInitialised Then .Fields.Grid.Initialise()

				If Not .IsInitialised OrElse .Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
					.DataBinder.Refresh_Grid()

					' A grid that has been reloaded is made EnabledAndVisible again through its
					' dependency permission.
					.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible
				End If
			End With
		End Sub
		''' <summary>
		''' Does nothing while a tab filter refresh is in progress or the tally reports events. This
		''' stops a reload from starting partway through a filter change. The filter handlers below
		''' decrement the tally before calling this method so that their own call gets through.
		''' </summary>
		Public Sub RefreshGrids_TaxReturnTypeTaxPeriodTab(sender As Object, e As EventArgs)

			With _cfg

				If Not .IsScreenTabFilterRefreshInProgress AndAlso Not .TabFilterEventTally.HasEvents Then

					' When the filters are not valid, the grid is cleared and hidden rather than
					' loaded. Because TaxReturnTypeTaxPeriodGrid_IsValid treats a Hidden grid as
					' valid, a cleared grid never blocks Save.
					If .DataBinder.TaxReturnTypeTaxPeriodTabFilters_IsValid Then

						If Not .Fields.TaxReturnTypeTaxPeriodGrid.IsInitialised Then .Fields.TaxReturnTypeTaxPeriodGrid.Initialise()

						' The reload rule is the same as for the main grid: not initialised,
						' dirty, or stale cached data.
						If Not .IsInitialised OrElse .Fields.TaxReturnTypeTaxPeriodGrid.IsDirty OrElse Not TaxReturnTypeTaxPeriodGrid_DATA.IsValid Then
							.DataBinder.Refresh_TaxReturnTypeTaxPeriodGrid()

							.Fields.TaxReturnTypeTaxPeriodGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible
						End If
					Else
						.Fields.TaxReturnTypeTaxPeriodGrid.Clear()

						.Fields.TaxReturnTypeTaxPeriodGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
					End If
				End If
			End With
		End Sub
		''' <summary>
		''' Applies the same guard, filter test, lazy initialisation and reload rule as the tax
		''' period tab, but to the income type grid.
		''' </summary>
		Public Sub RefreshGrids_TaxReturnTypeIncomeTypeTab(sender As Object, e As EventArgs)

			With _cfg

				If Not .IsScreenTabFilterRefreshInProgress AndAlso Not .TabFilterEventTally.HasEvents Then

					If .DataBinder.TaxReturnTypeIncomeTypeTabFilters_IsValid Then

						If Not .Fields.TaxReturnTypeIncomeTypeGrid.IsInitialised Then .Fields.TaxReturnTypeIncomeTypeGrid.Initialise()

						If Not .IsInitialised OrElse .Fields.TaxReturnTypeIncomeTypeGrid.IsDirty OrElse Not TaxReturnTypeIncomeTypeGrid_DATA.IsValid Then
							.DataBinder.Refresh_TaxReturnTypeIncomeTypeGrid()

							.Fields.TaxReturnTypeIncomeTypeGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible
						End If
					Else
						.Fields.TaxReturnTypeIncomeTypeGrid.Clear()

						.Fields.TaxReturnTypeIncomeTypeGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
					End If
				End If
			End With
		End Sub
		''' <summary>
		''' Stores the row's validity in COLUMN_ISVALID so that Grid_IsValid can scan stored flags
		''' instead of re-validating every row. When row is Nothing, no flag is written but
		''' permissions are still recomputed.
		''' </summary>
		Public Sub Grid_GridChanged(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

			If row IsNot Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)

			Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Grid, _cfg.Fields.Grid.Name)
		End Sub
		''' <summary>
		''' Same pattern for the tax period grid: store the row's valid flag, then recompute that
		''' tab's permissions.
		''' </summary>
		Public Sub TaxReturnTypeTaxPeriodGrid_GridChanged(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

			If row IsNot Nothing Then row.Value(Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ISVALID) = TaxReturnTypeTaxPeriodGrid_RowIsValid(row)

			TaxReturnTypeTaxPeriod_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Grid, _cfg.Fields.TaxReturnTypeTaxPeriodGrid.Name)
		End Sub
		''' <summary>
		''' Same pattern for the income type grid.
		''' </summary>
		Public Sub TaxReturnTypeIncomeTypeGrid_GridChanged(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

			If row IsNot Nothing Then row.Value(Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ISVALID) = TaxReturnTypeIncomeTypeGrid_RowIsValid(row)

			TaxReturnTypeIncomeType_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Grid, _cfg.Fields.TaxReturnTypeIncomeTypeGrid.Name)
		End Sub

		''' <summary>
		''' Dispatches on the button column name. Delete acts on the grid's CurrentRow rather than
		''' the row argument, while the two edit buttons use the row argument.
		''' </summary>
		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

			With _cfg.Fields

				Select Case buttonName
					Case "GRID_DELETEBUTTON"
						' Deletion is refused for a row that is neither newly added nor has a
						' TaxReturnTypeID. A row without an ID is removed outright. A row with an
						' ID only has COLUMN_ISDELETED flipped, so a second click on ID 5 turns
						' the flag from True back to False.
						If (Not .Grid.CurrentRow.IsAdded AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.TaxReturnTypeID) Is Nothing) Then
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
						Else
							If .Grid.CurrentRow.Value(Fields.Grid_Columns.TaxReturnTypeID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.TaxReturnTypeID) Is DBNull.Value Then
								.Grid.DeleteCurrentRow()
							Else
								.Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
							End If
							' After either kind of delete, the grid is marked dirty and
							' GridChanged is called. This re-validates the row and recomputes
							' permissions, which can put the screen into modal mode and show Save.
							.Grid.RepaintCurrentRow()

							.Grid.IsDirty = True
							Grid_GridChanged(.Grid, .Grid.CurrentRow)
						End If

					' Opens another instance of this screen with SpawnParameters that select the
					' tax period tab and carry the clicked row's TaxReturnTypeID. A row with no ID
					' opens nothing.
					Case "GRID_EDITTAXRETURNTYPE_TAXPERIODBUTTON"
						If row.Value(Fields.Grid_Columns.TaxReturnTypeID) IsNot Nothing Then RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters() With {.IsTaxReturnTypeTaxPeriodTab = True, .TaxReturnTypeTaxPeriod_TaxReturnTypeID = row.Value(Fields.Grid_Columns.TaxReturnTypeID)}, False)

					' Same as the tax period button, but selects the income type tab.
					Case "GRID_EDITTAXRETURNTYPE_INCOMETYPEBUTTON"
						If row.Value(Fields.Grid_Columns.TaxReturnTypeID) IsNot Nothing Then RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters() With {.IsTaxReturnTypeIncomeTypeTab = True, .TaxReturnTypeIncomeType_TaxReturnTypeID = row.Value(Fields.Grid_Columns.TaxReturnTypeID)}, False)

				End Select

			End With

		End Sub
		''' <summary>
		''' Reacts only to a click on the error-button column of a row whose COLUMN_ERRORFLAG is
		''' set. Any other click does nothing.
		''' </summary>
		Friend Sub Grid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)

			With _cfg.Fields

				If _
					column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then

					' Empty error text still produces a message box, showing the fallback text
					' instead.
					If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT))
					Else
						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved")
					End If
				End If
			End With
		End Sub
		''' <summary>
		''' Same error popup logic for the tax period grid.
		''' </summary>
		Friend Sub TaxReturnTypeTaxPeriodGrid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)

			With _cfg.Fields

				If _
					column.Equals(Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ERRORFLAG) Then

					If row.Value(Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(row.Value(Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ERRORTEXT))
					Else
						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved")
					End If
				End If
			End With
		End Sub
		''' <summary>
		''' Same error popup logic for the income type grid.
		''' </summary>
		Friend Sub TaxReturnTypeIncomeTypeGrid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)

			With _cfg.Fields

				If _
					column.Equals(Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ERRORFLAG) Then

					If row.Value(Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(row.Value(Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ERRORTEXT))
					Else
						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved")
					End If
				End If
			End With
		End Sub

		''' <summary>
		''' The tally goes up, the grid's cached data is dropped, and the tally comes back down
		''' before the refresh call. If Decrement came after the refresh, the HasEvents guard in
		''' RefreshGrids_TaxReturnTypeTaxPeriodTab could still see this change and skip the reload.
		''' </summary>
		Public Sub TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try

				With _cfg.Fields

					_cfg.TabFilterEventTally.Increment()

					' Clearing CacheItem stops the next refresh from reusing data loaded under the
					' previous filter value.
					TaxReturnTypeTaxPeriodGrid_DATA.CacheItem = Nothing


					_cfg.TabFilterEventTally.Decrement()

					_cfg.BusinessLogic.RefreshGrids_TaxReturnTypeTaxPeriodTab(sender, e)
				End With

			Catch sdex As TELRAREL.Common.Structures.ScreenDataException

				_cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage, , , )

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				If _cfg.IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)

			End Try
		End Sub
		''' <summary>
		''' Same sequence as the combo box handler, triggered by the active-only checkbox.
		''' </summary>
		Public Sub TaxReturnTypeTaxPeriod_IsActiveFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
			Try

				With _cfg.Fields

					_cfg.TabFilterEventTally.Increment()

					TaxReturnTypeTaxPeriodGrid_DATA.CacheItem = Nothing

					_cfg.TabFilterEventTally.Decrement()

					_cfg.BusinessLogic.RefreshGrids_TaxReturnTypeTaxPeriodTab(sender, e)
				End With

			Catch sdex As TELRAREL.Common.Structures.ScreenDataException

				_cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage, , , )

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				If _cfg.IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)

			End Try
		End Sub
		''' <summary>
		''' Same sequence for the income type tab's type filter.
		''' </summary>
		Public Sub TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try

				With _cfg.Fields

					_cfg.TabFilterEventTally.Increment()

					TaxReturnTypeIncomeTypeGrid_DATA.CacheItem = Nothing


					_cfg.TabFilterEventTally.Decrement()

					_cfg.BusinessLogic.RefreshGrids_TaxReturnTypeIncomeTypeTab(sender, e)
				End With

			Catch sdex As TELRAREL.Common.Structures.ScreenDataException

				_cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage, , , )

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				If _cfg.IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)

			End Try
		End Sub
		''' <summary>
		''' Same sequence for the income type tab's active-only checkbox.
		''' </summary>
		Public Sub TaxReturnTypeIncomeType_IsActiveFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
			Try

				With _cfg.Fields

					_cfg.TabFilterEventTally.Increment()

					TaxReturnTypeIncomeTypeGrid_DATA.CacheItem = Nothing

					_cfg.TabFilterEventTally.Decrement()

					_cfg.BusinessLogic.RefreshGrids_TaxReturnTypeIncomeTypeTab(sender, e)
				End With

			Catch sdex As TELRAREL.Common.Structures.ScreenDataException

				_cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage, , , )

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				If _cfg.IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)

			End Try
		End Sub

		''' <summary>
		''' Pending edits mean the DataBinder or the grid reports dirty. Validity comes from
		''' Grid_IsValid. screenModalPermissionEngaged is a Static local, kept per instance, that
		''' remembers the last modal state applied. The app-wide changes below (IsModal, other
		''' windows, menus, other tabs, dropdown button) therefore run only when the dirty state
		''' flips.
		''' </summary>
		Public Sub Grid_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
			Static screenModalPermissionEngaged As Boolean
			Dim permType As RalnoRo.WinForms.Security.PermissionType

			With _cfg.Fields
				Dim isGridRowsDirty As Boolean = _cfg.DataBinder.IsDirty

				If _cfg.Fields.Grid.IsDirty Then
					isGridRowsDirty = True
				End If

				Dim isGridValid As Boolean = True

				If Not Grid_IsValid() Then
					isGridValid = False
				End If


				' Example: the first edit makes isGridRowsDirty True while the flag is False. The
				' main form goes modal, and other windows, the menus and the other two tabs become
				' VisibleButDisabled. Later edits match the flag and skip this block. Once a
				' refresh clears the dirty state, everything is switched back to
				' EnabledAndVisible.
				If screenModalPermissionEngaged <> isGridRowsDirty Then

					screenModalPermissionEngaged = isGridRowsDirty


					RalnoRo.WinForms.Base.App.MainForm.IsModal = isGridRowsDirty

					If isGridRowsDirty Then permType = RalnoRo.WinForms.Security.PermissionType.VisibleButDisabled Else permType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible

					RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(permType)

					RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permType 'screen controls; left

					RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permType 'screen controls; right


					' "Grid" excludes this tab, so only the other two tabs are disabled and the
					' user stays where the edits are.
					SetScreenTabModalPermissionType("Grid", permType)

					Fields.Grid_Columns.GridDropdownButton.ControlPermissions.ModalPermissionType = permType

				End If

				' Save is shown only for dirty and valid data, while Cancel follows dirtiness
				' alone. For example, a dirty grid with one row missing its TaxReturnTypeName
				' hides Save but keeps Cancel, so the edits can only be fixed or discarded.
				If isGridRowsDirty AndAlso isGridValid Then
					.GridSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible
				Else
					.GridSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				End If

				If isGridRowsDirty Then
					.GridCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible
				Else
					.GridCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				End If

				' Runs after all ModalPermissionType values above have been set, so the grid picks
				' up the final state.
				.Grid.ApplyPermissionType()

			End With
		End Sub
		''' <summary>
		''' Follows the same rules as Grid_RefreshControlPermissions, with its own Static flag. When
		''' the screen goes modal, this tab's two filter controls are disabled, so the filter cannot
		''' change while edits are pending.
		''' </summary>
		Public Sub TaxReturnTypeTaxPeriod_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
			Static screenModalPermissionEngaged As Boolean
			Dim permType As RalnoRo.WinForms.Security.PermissionType

			With _cfg.Fields
				Dim isGridRowsDirty As Boolean = _cfg.DataBinder.IsDirty

				If _cfg.Fields.TaxReturnTypeTaxPeriodGrid.IsDirty Then
					isGridRowsDirty = True
				End If

				Dim isGridValid As Boolean = True

				If Not TaxReturnTypeTaxPeriodGrid_IsValid() Then
					isGridValid = False
				End If


				If screenModalPermissionEngaged <> isGridRowsDirty Then

					screenModalPermissionEngaged = isGridRowsDirty


					RalnoRo.WinForms.Base.App.MainForm.IsModal = isGridRowsDirty

					If isGridRowsDirty Then permType = RalnoRo.WinForms.Security.PermissionType.VisibleButDisabled Else permType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible

					RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(permType)

					RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permType 'screen controls; left

					RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permType 'screen controls; right


					' Excludes this tab, so only the main grid tab and the income type tab are
					' disabled.
					SetScreenTabModalPermissionType("TaxReturnTypeTaxPeriod", permType)

					.TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = permType
					.TaxReturnTypeTaxPeriod_IsActiveFilterCheckBox.ControlPermissions.ModalPermissionType = permType


				End If

				If isGridRowsDirty AndAlso isGridValid Then
					.TaxReturnTypeTaxPeriodSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible
				Else
					.TaxReturnTypeTaxPeriodSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				End If

				If isGridRowsDirty Then
					.TaxReturnTypeTaxPeriodCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible
				Else
					.TaxReturnTypeTaxPeriodCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				End If

				.TaxReturnTypeTaxPeriodGrid.ApplyPermissionType()

			End With
		End Sub
		''' <summary>
		''' Same rules for the income type tab, including disabling its two filter controls while
		''' edits are pending.
		''' </summary>
		Public Sub TaxReturnTypeIncomeType_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
			Static screenModalPermissionEngaged As Boolean
			Dim permType As RalnoRo.WinForms.Security.PermissionType

			With _cfg.Fields
				Dim isGridRowsDirty As Boolean = _cfg.DataBinder.IsDirty

				If _cfg.Fields.TaxReturnTypeIncomeTypeGrid.IsDirty Then
					isGridRowsDirty = True
				End If

				Dim isGridValid As Boolean = True

				If Not TaxReturnTypeIncomeTypeGrid_IsValid() Then
					isGridValid = False
				End If


				If screenModalPermissionEngaged <> isGridRowsDirty Then

					screenModalPermissionEngaged = isGridRowsDirty


					RalnoRo.WinForms.Base.App.MainForm.IsModal = isGridRowsDirty

					If isGridRowsDirty Then permType = RalnoRo.WinForms.Security.PermissionType.VisibleButDisabled Else permType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible

					RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(permType)

					RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permType 'screen controls; left

					RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permType 'screen controls; right


					SetScreenTabModalPermissionType("TaxReturnTypeIncomeType", permType)

					.TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = permType
					.TaxReturnTypeIncomeType_IsActiveFilterCheckBox.ControlPermissions.ModalPermissionType = permType


				End If

				If isGridRowsDirty AndAlso isGridValid Then
					.TaxReturnTypeIncomeTypeSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible
				Else
					.TaxReturnTypeIncomeTypeSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				End If

				If isGridRowsDirty Then
					.TaxReturnTypeIncomeTypeCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible
				Else
					.TaxReturnTypeIncomeTypeCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				End If

				.TaxReturnTypeIncomeTypeGrid.ApplyPermissionType()

			End With
		End Sub
		''' <summary>
		''' Sets the permission on every tab except the one named. A name that matches none of the
		''' three strings applies it to all three tabs.
		''' </summary>
		Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As RalnoRo.WinForms.Security.PermissionType)

			With _cfg.Fields
				If excludeScreenTab <> "Grid" Then .GridTab.ControlPermissions.ModalPermissionType = permissionType 'screen controls; tabs
				If excludeScreenTab <> "TaxReturnTypeTaxPeriod" Then .TaxReturnTypeTaxPeriodTab.ControlPermissions.ModalPermissionType = permissionType 'screen controls; tabs
				If excludeScreenTab <> "TaxReturnTypeIncomeType" Then .TaxReturnTypeIncomeTypeTab.ControlPermissions.ModalPermissionType = permissionType 'screen controls; tabs
			End With
		End Sub
#Region " Validation "
		''' <summary>
		''' A Hidden grid, or one with no data, counts as valid. Otherwise the stored COLUMN_ISVALID
		''' flags are scanned. When none is false, the grid is dirty and a current row exists, that
		''' row is checked directly. This catches an edit not yet written to its stored flag.
		''' Example: three rows stored as valid, but the current row's name has just been cleared,
		''' so the result is False.
		''' </summary>
		Public Function Grid_IsValid() As Boolean

			With _cfg.Fields

				If .Grid.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden OrElse .Grid.Data Is Nothing Then
					Return True
				Else
					Dim gridHasInvalidRows = .Grid.Data.AsEnumerable.Any(Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))
					Dim gridCurrentRow As RalnoRo.WinForms.Controls.Grids.GridRow = .Grid.CurrentRow(True)

					If Not gridHasInvalidRows AndAlso .Grid.IsDirty AndAlso gridCurrentRow IsNot Nothing Then
						Return Grid_RowIsValid(gridCurrentRow)
					Else
						Return Not gridHasInvalidRows
					End If
				End If
			End With
		End Function
		''' <summary>
		''' A missing row is invalid. A row marked deleted is valid whatever it holds, so a deleted
		''' row with a blank name does not block Save. Otherwise TaxReturnTypeName must have a
		''' value.
		''' </summary>
		Public Function Grid_RowIsValid(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean

			With _cfg.Fields

				If row Is Nothing Then
					Return False
				ElseIf row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED) Then
					Return True
				ElseIf row.ValidationValue(Fields.Grid_Columns.TaxReturnTypeName) Is Nothing Then
					Return False
				Else

					Return True
				End If
			End With
		End Function
		''' <summary>
		''' Same scan as Grid_IsValid, applied to the tax period grid and checked by
		''' TaxReturnTypeTaxPeriodGrid_RowIsValid.
		''' </summary>
		Public Function TaxReturnTypeTaxPeriodGrid_IsValid() As Boolean

			With _cfg.Fields

				If .TaxReturnTypeTaxPeriodGrid.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden OrElse .TaxReturnTypeTaxPeriodGrid.Data Is Nothing Then
					Return True
				Else
					Dim gridHasInvalidRows = .TaxReturnTypeTaxPeriodGrid.Data.AsEnumerable.Any(Function(row) Not row.Field(Of Boolean?)(Fields.TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ISVALID.ColumnName))
					Dim gridCurrentRow As RalnoRo.WinForms.Controls.Grids.GridRow = .TaxReturnTypeTaxPeriodGrid.CurrentRow(True)

					If Not gridHasInvalidRows AndAlso .TaxReturnTypeTaxPeriodGrid.IsDirty AndAlso gridCurrentRow IsNot Nothing Then
						Return TaxReturnTypeTaxPeriodGrid_RowIsValid(gridCurrentRow)
					Else
						Return Not gridHasInvalidRows
					End If
				End If
			End With
		End Function
		''' <summary>
		''' Only IsActive is checked. Unlike the main grid, there is no deleted-row exemption.
		''' </summary>
		Public Function TaxReturnTypeTaxPeriodGrid_RowIsValid(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean

			With _cfg.Fields

				If row Is Nothing Then
					Return False
				ElseIf row.ValidationValue(Fields.TaxReturnTypeTaxPeriodGrid_Columns.IsActive) Is Nothing Then
					Return False
				Else

					Return True
				End If
			End With
		End Function
		''' <summary>
		''' Same scan as Grid_IsValid, applied to the income type grid.
		''' </summary>
		Public Function TaxReturnTypeIncomeTypeGrid_IsValid() As Boolean

			With _cfg.Fields

				If .TaxReturnTypeIncomeTypeGrid.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden OrElse .TaxReturnTypeIncomeTypeGrid.Data Is Nothing Then
					Return True
				Else
					Dim gridHasInvalidRows = .TaxReturnTypeIncomeTypeGrid.Data.AsEnumerable.Any(Function(row) Not row.Field(Of Boolean?)(Fields.TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ISVALID.ColumnName))
					Dim gridCurrentRow As RalnoRo.WinForms.Controls.Grids.GridRow = .TaxReturnTypeIncomeTypeGrid.CurrentRow(True)

					If Not gridHasInvalidRows AndAlso .TaxReturnTypeIncomeTypeGrid.IsDirty AndAlso gridCurrentRow IsNot Nothing Then
						Return TaxReturnTypeIncomeTypeGrid_RowIsValid(gridCurrentRow)
					Else
						Return Not gridHasInvalidRows
					End If
				End If
			End With
		End Function
		''' <summary>
		''' As for tax periods, only IsActive must have a value.
		''' </summary>
		Public Function TaxReturnTypeIncomeTypeGrid_RowIsValid(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean

			With _cfg.Fields

				If row Is Nothing Then
					Return False
				ElseIf row.ValidationValue(Fields.TaxReturnTypeIncomeTypeGrid_Columns.IsActive) Is Nothing Then
					Return False
				Else

					Return True
				End If
			End With
		End Function
#End Region
#Region " Events "
		''' <summary>
		''' Acts only while the Save button is EnabledAndVisible, so calls from Alt+S or elsewhere
		''' do nothing when there is nothing valid to save. After the save, SaveErrorMessage is
		''' built from ErrorCount, so two failed rows give "2 record(s) could not be saved...".
		''' </summary>
		Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)
			Dim refresh As Boolean = True
			Dim allSaved As Boolean = True

			With _cfg.Fields

				If .GridSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible Then

					If refresh Then
						If allSaved Then
							allSaved = _cfg.DataBinder.Grid_Save()
						End If

						If .Grid.IsPartialSuccess Then
						End If

						If .Grid.HasError Then

							.Grid.SaveErrorMessage = $"{.Grid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
						Else

							.Grid.SaveErrorMessage = Nothing
						End If
					End If


					' When Grid_Save returns True, the whole configuration refreshes. When it
					' returns False, only this grid reloads, and the stored message is shown if
					' the grid reports errors, leaving the red error icons for Grid_RowClick.
					If refresh And allSaved Then
						_cfg.Refresh()
					ElseIf refresh Then

						_cfg.DataBinder.Refresh_Grid()

						If .Grid.HasError Then
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
						End If
					End If
				End If
			End With
		End Sub
		''' <summary>
		''' Same save flow as GridSaveButton_Click, through TaxReturnTypeTaxPeriodGrid_Save,
		''' reloading only the tax period grid on failure.
		''' </summary>
		Public Sub TaxReturnTypeTaxPeriodSaveButton_Click(sender As Object, e As EventArgs)
			Dim refresh As Boolean = True
			Dim allSaved As Boolean = True

			With _cfg.Fields

				If .TaxReturnTypeTaxPeriodSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible Then

					If refresh Then
						If allSaved Then
							allSaved = _cfg.DataBinder.TaxReturnTypeTaxPeriodGrid_Save()
						End If

						If .TaxReturnTypeTaxPeriodGrid.IsPartialSuccess Then
						End If

						If .TaxReturnTypeTaxPeriodGrid.HasError Then

							.TaxReturnTypeTaxPeriodGrid.SaveErrorMessage = $"{.TaxReturnTypeTaxPeriodGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
						Else

							.TaxReturnTypeTaxPeriodGrid.SaveErrorMessage = Nothing
						End If
					End If


					If refresh And allSaved Then
						_cfg.Refresh()
					ElseIf refresh Then

						_cfg.DataBinder.Refresh_TaxReturnTypeTaxPeriodGrid()

						If .TaxReturnTypeTaxPeriodGrid.HasError Then
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(.TaxReturnTypeTaxPeriodGrid.SaveErrorMessage)
						End If
					End If
				End If
			End With
		End Sub
		''' <summary>
		''' Same save flow for the income type grid.
		''' </summary>
		Public Sub TaxReturnTypeIncomeTypeSaveButton_Click(sender As Object, e As EventArgs)
			Dim refresh As Boolean = True
			Dim allSaved As Boolean = True

			With _cfg.Fields

				If .TaxReturnTypeIncomeTypeSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndVisible Then

					If refresh Then
						If allSaved Then
							allSaved = _cfg.DataBinder.TaxReturnTypeIncomeTypeGrid_Save()
						End If

						If .TaxReturnTypeIncomeTypeGrid.IsPartialSuccess Then
						End If

						If .TaxReturnTypeIncomeTypeGrid.HasError Then

							.TaxReturnTypeIncomeTypeGrid.SaveErrorMessage = $"{.TaxReturnTypeIncomeTypeGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
						Else

							.TaxReturnTypeIncomeTypeGrid.SaveErrorMessage = Nothing
						End If
					End If


					If refresh And allSaved Then
						_cfg.Refresh()
					ElseIf refresh Then

						_cfg.DataBinder.Refresh_TaxReturnTypeIncomeTypeGrid()

						If .TaxReturnTypeIncomeTypeGrid.HasError Then
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(.TaxReturnTypeIncomeTypeGrid.SaveErrorMessage)
						End If
					End If
				End If
			End With
		End Sub
		''' <summary>
		''' Discards pending edits by refreshing the whole configuration. The KeyDown cancel
		''' shortcuts on all three tabs call this one handler.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

			End With

			_cfg.Refresh()
		End Sub
#End Region

		''' <summary>
		''' When focus leaves an invalid grid and the current row is a new row, that row is deleted,
		''' so an unfinished blank row does not stay behind. Invalid rows that already existed are
		''' left alone.
		''' </summary>
		Friend Sub Grid_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields

				If Not Grid_IsValid() AndAlso .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow Then
					.Grid.DeleteCurrentRow()
				End If
			End With
		End Sub

		''' <summary>
		''' Same rule for the tax period grid.
		''' </summary>
		Friend Sub TaxReturnTypeTaxPeriodGrid_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields

				If Not TaxReturnTypeTaxPeriodGrid_IsValid() AndAlso .TaxReturnTypeTaxPeriodGrid.CurrentRow IsNot Nothing AndAlso .TaxReturnTypeTaxPeriodGrid.CurrentRow.IsNewRow Then
					.TaxReturnTypeTaxPeriodGrid.DeleteCurrentRow()
				End If
			End With
		End Sub

		''' <summary>
		''' Same rule for the income type grid.
		''' </summary>
		Friend Sub TaxReturnTypeIncomeTypeGrid_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields

				If Not TaxReturnTypeIncomeTypeGrid_IsValid() AndAlso .TaxReturnTypeIncomeTypeGrid.CurrentRow IsNot Nothing AndAlso .TaxReturnTypeIncomeTypeGrid.CurrentRow.IsNewRow Then
					.TaxReturnTypeIncomeTypeGrid.DeleteCurrentRow()
				End If
			End With
		End Sub
	End Class
End Namespace
