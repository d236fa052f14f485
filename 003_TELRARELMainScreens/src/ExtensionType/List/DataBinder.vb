' Loads the extension type list grid and its filter panel, and saves grid edits back through the
' data layer. RefreshMainFilters fills the tax authority and project type filters, and its choices
' feed the query in Refresh_Grid. Grid_Save deletes flagged rows and saves changed ones. Rows that
' fail to save are copied into the grid's ErrorData, and the next Refresh_Grid merges them into
' the freshly loaded rows and then clears ErrorData. Any load failure ends in the configuration's
' abort-and-close path.
Imports System.Data.Common
Imports RalnoRo.DAL.Parameters
Imports RalnoRo.DAL.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Utils
Imports TELRAREL.Main.Screens.ExtensionType.List.Fields
Imports TELRAREL.Main.Screens.ExtensionType.List.Fields.Grid_Columns
Imports RalnoRo.WinForms.Security

Namespace ExtensionType.List

Public Class DataBinder

	''' <summary>
	''' Shared screen configuration that supplies the controls (Fields), initialisation state, spawn
	''' parameters and the abort handling.
	''' </summary>
	Private ReadOnly _cfg As Configuration
	Public Property IsDirty As Boolean = False


	Public Sub New(configuration As Configuration)
		_cfg = configuration
	End Sub

	''' <summary>
	''' Reloads the grid from the current filter values and puts back any rows that failed in the
	''' last Grid_Save, so the user can correct them.
	''' </summary>
	Public Sub Refresh_Grid()
		With _cfg.Fields
			Try
				Me.RefreshGridCombos_Grid()

				Me.RefreshGridCombos_Grid()


				' The selected tax authority, the active flag and the selected project type are
				' passed straight to the query, so RefreshMainFilters must have set them first.
				Grid_DATA.CacheItem = RENNONOR.DataLayer.ExtensionType.Get(.TaxAuthorityIDFilterComboBox.SelectedValue, .IsActiveFilterCheckBox.IsChecked, .FilterProjectTypeIDFilterComboBox.SelectedValue)

				If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

				.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

				Dim dt As DataTable = Grid_DATA.CacheItem.Data


				' Add columns 

				dt.Columns.Add(New DataColumn(COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				' Grid_Save reads these helper columns, so every loaded row starts as valid, not
				' deleted, unchanged and without error.
				dt.Columns.Add(New DataColumn(COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dt.Columns.Add(New DataColumn(COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dt.Columns.Add(New DataColumn(COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				dt.Columns.Add(New DataColumn(COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				' Only Grid_Save fills ErrorData, when a delete or save fails.
				If .Grid.ErrorData IsNot Nothing Then

					' Bind errors 

					Dim notFound As New List(Of String)()

					For Each row As DataRow In .Grid.ErrorData.Rows
						Dim extensionTypeIdValue As Int32? = row.Field(Of Int32?)(ExtensionTypeID.ColumnName)
						If extensionTypeIdValue IsNot Nothing Then
							' Grid rows aren't a DataTable so you can't query directly using LINQ 

							Dim dataRows = dt.Rows.Cast(Of DataRow).Where(Function(row1) row1.Field(Of Int32?)(ExtensionTypeID.ColumnName) = extensionTypeIdValue).Select(Function(row2) row2)
							' The matching fresh row is overwritten in full with the failed row's
							' values, so the user's edits and error text come back. This relies on
							' ErrorData having the same column layout as the table built above.
							If dataRows.Any() Then

								' add error 

								dt.Rows(dt.Rows.IndexOf(dataRows(0))).ItemArray = row.ItemArray

							Else
								' error - should never happen 

								Dim msg = row.Field(Of String)(COLUMN_ERRORTEXT.ColumnName)
								' The warning line gives the ID and, when the message has an
								' asterisk, the error text from the first asterisk onward.
								notFound.Add($"{ExtensionTypeID.ColumnName}: {extensionTypeIdValue}{vbCrLf}{If(msg.Substring(msg.IndexOf("*"c)) & vbCrLf, "")}")

							End If
						Else
							' New row 

							Dim newRow = dt.NewRow()
							newRow.ItemArray = row.ItemArray
							' A row without an ID was a failed insert, so it has no match and is
							' added at the top of the grid.
							dt.Rows.InsertAt(newRow, 0)
						End If
					Next


					' If error(s) could not be bound then show warning 

					If notFound.Count > 0 Then
						MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, notFound.ToArray())}", False)
					End If

					' The error button stays visible (disabled) only if at least one error row was
					' bound. For example, 3 errors with 1 not found gives 3 > 1, so the button is
					' shown; 2 errors with both not found hides it.
					If .Grid.ErrorData.Rows.Count > notFound.Count Then
						COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
					Else
						COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					End If

					' error binding so run screen in edit mode 

					.Grid.IsInsertable = False
					' The grid is marked dirty so the re-bound failed rows are sent again on the
					' next save.
					.Grid.IsDirty = True
				Else

					' result does not have errors so run screen in browse mode 

					COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					.Grid.IsInsertable = True
					.Grid.IsDirty = False

				End If

				' Cleared so that a later refresh does not re-apply errors that have already been
				' shown.
				.Grid.ErrorData = Nothing

				.Grid.RefreshGrid(dt, Nothing)

				.Grid.ControlPermissions.ApplyPermissionType()
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Finally
				' Runs after both catch blocks, so any failure recorded by SetAbortAndClose
				' reaches the critical error handler.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End With
	End Sub


	''' <summary>
	''' Loads the month list that feeds the ExtensionDueMonthID grid combo. A failed load throws,
	''' and Refresh_Grid's handler catches it.
	''' </summary>
	Private Sub RefreshGridCombos_Grid()
		With _cfg.Fields
			Grid_DATA.ExtensionDueMonthID_CACHEITEM = RENNONOR.DataLayer.MonthOfYear.Get(Nothing)
			If Not Grid_DATA.ExtensionDueMonthID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.ExtensionDueMonthID_CACHEITEM, False, False)
			.Grid.SetComboData(ExtensionDueMonthID, Grid_DATA.ExtensionDueMonthID_CACHEITEM?.Data)
		End With
	End Sub

	Public Sub RefreshMainFilters()
		With _cfg.Fields

			' Events are suppressed while the filters are set in code. The Finally below turns
			' them back on even if a load throws.
			WFSV.IsSuppressEvents = True
			Try

			' On first load the filters start empty; the active checkbox may be switched on
			' further down.
			If Not _cfg.IsInitialised Then
				.TaxAuthorityIDFilterComboBox.SelectedValue = Nothing
				.FilterProjectTypeIDFilterComboBox.SelectedValue = Nothing
				.IsActiveFilterCheckBox.IsChecked = False
			End If

			FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM = RENNONOR.DataLayer.TaxAuthority.Get(False, Nothing)
			If Not FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM, False, False)
			.TaxAuthorityIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TaxAuthorityID_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYID, TELRAREL.Common.DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYNAME)


			' On first load the active filter defaults to checked, unless the screen was opened
			' with a spawn value; then it stays unchecked.
			If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
				.IsActiveFilterCheckBox.IsChecked = True
			End If



			' Set FilterProjectTypeIDFilterComboBox 

			If .TaxAuthorityIDFilterComboBox.SelectedValue IsNot Nothing Then
				' Project types are listed only for the selected tax authority, so this combo
				' depends on the tax authority filter.
				FILTER_PANEL_DATA.FilterProjectTypeID_CACHEITEM = RENNONOR.DataLayer.ProjectType_SimpleList.Get(False, Nothing, .TaxAuthorityIDFilterComboBox.SelectedValue, False)
				If Not FILTER_PANEL_DATA.FilterProjectTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterProjectTypeID_CACHEITEM, False, False)

				.FilterProjectTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterProjectTypeID_CACHEITEM.Data, ProjectType_SimpleList.Fields.PROJECTTYPEID, ProjectType_SimpleList.Fields.PROJECTTYPECODE)

				.FilterProjectTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

			Else

				' With no tax authority, the project type filter is cleared and disabled, so a
				' stale value cannot reach the grid query.
				.FilterProjectTypeIDFilterComboBox.SelectedValue = Nothing
				.FilterProjectTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled

			End If

			Finally
				WFSV.IsSuppressEvents = False
			End Try


			' The filter button is hidden until Filters_IsValid passes.
			If _cfg.DataBinder.Filters_IsValid() Then

				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

			Else

				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden

			End If

		End With
	End Sub

	''' <summary>
	''' Only the tax authority is required; the project type and the active flag may be left empty.
	''' </summary>
	Public Function Filters_IsValid() As Boolean
		If _cfg.Fields.TaxAuthorityIDFilterComboBox.SelectedValue Is Nothing Then Return False
		Return True
	End Function

	''' <summary>
	''' Sends deletes first and then inserts and updates, counting successes and failures on the
	''' grid. Failed rows collect in ErrorData for the next Refresh_Grid. Nothing is sent if the
	''' grid is not dirty.
	''' </summary>
	Public Function Grid_Save() As Boolean
		With _cfg.Fields
			If .Grid.IsDirty Then


				.Grid.ResetCounts()


				' Deleted rows processing 

				For Each deletedRow In .Grid.Data.AsEnumerable.Where(Function(gridRow) gridRow.Field(Of Boolean?)(COLUMN_ISDELETED.ColumnName).GetValueOrDefault()).Select(Function(extensiontype) extensiontype)

					' A null deleted flag counts as false, so only rows explicitly flagged are
					' deleted here.
					Dim ProcResult As ProcResult = RENNONOR.DataLayer.ExtensionType.Delete(deletedRow.Field(Of Int32?)(TELRAREL.Common.DAL.Silos.ExtensionType.Fields.EXTENSIONTYPEID))

					If Not ProcResult.Success Then

						' Validation failures are shown to the user through the row's error text
						' but are not logged.
						If ProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(ProcResult)


						deletedRow.SetField(COLUMN_ERRORTEXT.ColumnName, ProcResult.UserErrorMessage(Nothing, Nothing))
						deletedRow.SetField(COLUMN_ERRORFLAG.ColumnName, True)
						If .Grid.ErrorData Is Nothing Then

							' ErrorData is created on the first failure only. Clone copies the
							' schema without rows, so ImportRow can add the failed row.
							.Grid.ErrorData = .Grid.Data.Clone()
						End If

						.Grid.ErrorData.ImportRow(deletedRow)
						.Grid.ErrorCount += 1

					Else
						' Success 

						.Grid.SuccessCount += 1
					End If

				Next



				' changed rows processing 
				' 		insert and update 

				For Each changedRow In .Grid.Data.AsEnumerable.Where(Function(changedRow1) changedRow1.Field(Of Boolean?)(COLUMN_HASCHANGED.ColumnName) = True AndAlso changedRow1.Field(Of Boolean?)(COLUMN_ISDELETED.ColumnName) = False).Select(Function(extensiontype) extensiontype)

					' Only rows flagged as changed and explicitly not deleted are saved, so rows
					' deleted above are not sent again. A null IsActive is saved as false.
					Dim ProcResult As ProcResult = RENNONOR.DataLayer.ExtensionType.Save(changedRow.Field(Of Int32?)(TELRAREL.Common.DAL.Silos.ExtensionType.Fields.EXTENSIONDUEDAY), changedRow.Field(Of Int32?)(TELRAREL.Common.DAL.Silos.ExtensionType.Fields.EXTENSIONDUEMONTHID), changedRow.Field(Of Int32?)(TELRAREL.Common.DAL.Silos.ExtensionType.Fields.EXTENSIONTYPEID), changedRow.Field(Of String)(TELRAREL.Common.DAL.Silos.ExtensionType.Fields.EXTENSIONTYPENAME), changedRow.Field(Of Boolean?)(TELRAREL.Common.DAL.Silos.ExtensionType.Fields.ISACTIVE).GetValueOrDefault(), changedRow.Field(Of Int32?)(TELRAREL.Common.DAL.Silos.ExtensionType.Fields.TAXAUTHORITYID), changedRow.Field(Of Int32?)(TELRAREL.Common.DAL.Silos.ExtensionType.Fields.EXTENSIONDUEYEAROFFSET))

					If Not ProcResult.Success Then

						If ProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(ProcResult)


						changedRow.SetField(COLUMN_ERRORTEXT.ColumnName, ProcResult.UserErrorMessage(Nothing, Nothing))
						changedRow.SetField(COLUMN_ERRORFLAG.ColumnName, True)
						If .Grid.ErrorData Is Nothing Then

							.Grid.ErrorData = .Grid.Data.Clone()
						End If

						.Grid.ErrorData.ImportRow(changedRow)
						.Grid.ErrorCount += 1

					Else
						' Success 

						.Grid.SuccessCount += 1
					End If

				Next

			End If

			' The result is the grid's success state after this round of counts.
			Return .Grid.IsSuccess
		End With
	End Function

End Class

End Namespace
