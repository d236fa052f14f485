' Loads one US self-employment vehicle tax return into the screen's field set and fills the main
' tab's business filter and vehicle grid from the data layer. RefreshControls runs LoadScreenData,
' which caches the return row in SCREENDATA, then copies three flags from that cache into
' _cfg.Fields. RefreshTabFilters_MainTab fills the filter combo, and Refresh_Grid reads the
' combo's SelectedValue together with TaxReturnID to load the grid rows. The grid and filter
' methods turn any failure into _cfg.SetAbortAndClose followed by MainForm.ScreenCriticalError,
' while RefreshControls rethrows to its caller.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Editor
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Editor.Structures
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Presentation
Imports TELRAREL.Common.Framework
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Controls.Grids

Namespace TaxReturn_USSelfEmploymentVehicle.Editor

	Public Class DataBinder

#Region "Initialisation"

		''' <summary>
		''' Holds the field set, spawn parameters and initialisation and abort state that every
		''' method here reads.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Set to False by the constructor and at the end of RefreshControls; nothing in this class
		''' sets it to True.
		''' </summary>
		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

#End Region


#Region "Data Load"

		''' <summary>
		''' Throws ScreenDataException if the query fails, returns anything but one row, or the
		''' row's TAXRETURNID is NULL. With no TaxReturnID the cache is set to Nothing, so
		''' RefreshControls must not read it then.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If Not .TaxReturnID Is Nothing Then
					Dim screenItem = RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.Get(.TaxReturnID, Nothing)
					If Not screenItem.Success Then Throw New ScreenDataException(screenItem, False, False)
					If Not screenItem.IsSingleRow Then Throw New ScreenDataException(screenItem, True, False)
					' Rows(0) exists here because the single-row check above has already passed.
					If screenItem.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_USSelfEmploymentVehicle.Fields.TAXRETURNID) Is Nothing Then
						Throw New ScreenDataException(String.Format("{0} filtering results for 'Main_TaxSelfEmploymentIDFilterComboBox': 'TaxReturnID' is NULL", "An error occurred while"), False, True, Nothing, screenItem.ParameterText)
					End If
					SCREENDATA.CacheItem = screenItem
				Else
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub

#End Region


#Region "Screen Refresh"

		Public Sub RefreshControls()
			Dim fields = _cfg.Fields
			' Events stay suppressed while fields are written, and each exit path (rethrow, abort,
			' normal end) turns suppression off again.
			WFSV.IsSuppressEvents = True
			' Only on the first refresh are the flags reset and TaxReturnID taken from the spawn
			' parameters; later refreshes keep the current TaxReturnID.
			If Not _cfg.IsInitialised Then
				fields.HasTaxSelfEmploymentVehicle_US = False
				fields.IsNotValidNationality = False
				fields.TaxReturnID = Nothing
				fields.TaxReturnStatusID_IsFinal = False
				fields.TaxReturnID = _cfg.SpawnParameters.TaxReturnID
			End If
			Try
				LoadScreenData()
			Catch
				WFSV.IsSuppressEvents = False
				Throw
			End Try
			' Stops before reading SCREENDATA when an earlier step has already flagged the screen
			' to close.
			If _cfg.IsAbortAndClose Then
				WFSV.IsSuppressEvents = False
				Exit Sub
			End If
			' Each flag is read only when TaxReturnID is set, because otherwise the cache item was
			' set to Nothing in LoadScreenData.
			If Not fields.TaxReturnID Is Nothing Then
				fields.HasTaxSelfEmploymentVehicle_US = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_USSelfEmploymentVehicle.Fields.HASTAXSELFEMPLOYMENTVEHICLE_US, True)
			End If
			If Not fields.TaxReturnID Is Nothing Then
				fields.IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_USSelfEmploymentVehicle.Fields.ISNOTVALIDNATIONALITY, True)
			End If
			If Not fields.TaxReturnID Is Nothing Then
				fields.TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_USSelfEmploymentVehicle.Fields.TAXRETURNSTATUSID_ISFINAL, True)
			End If
			WFSV.IsSuppressEvents = False
			IsDirty = False
		End Sub

		Public Sub SetControlInitialValues()
		End Sub

#End Region

#Region "TabPage: Main Tab Grid"

		Public Sub Refresh_Grid()
			With _cfg.Fields
				Try
					If Not .TaxReturnID Is Nothing Then
						' The rows are filtered by the tax return and by the business chosen in
						' the main tab filter combo.
						Grid_DATA.CacheItem = RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.Get(.TaxReturnID, .Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue)
						If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

						'Set Grid Display Permissions
						.Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Full_ReadWrite

						Dim dt As DataTable = Grid_DATA.CacheItem.Data
						' Adds five client-side columns. ADO.NET fills rows already in the table
						' with each DefaultValue, so loaded rows start as valid, not deleted,
						' unchanged and error-free.
						dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
						dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

						If Not .Grid.ErrorData Is Nothing Then

							'Reinsert error data
							Dim failedRows As List(Of String) = New List(Of String)
							' A row with a TaxSelfEmploymentVehicleID replaces the matching loaded
							' row wholesale through ItemArray, which needs the same column order.
							' A row without an ID is a new row and goes to the top of the grid.
							For Each row As DataRow In .Grid.ErrorData.Rows
								Dim dr As DataRow
								Dim field_TAXSELFEMPLOYMENTVEHICLEID = row.Field(Of Integer?)(Fields.Grid_Columns.TaxSelfEmploymentVehicleID.ColumnName)
								If Not field_TAXSELFEMPLOYMENTVEHICLEID Is Nothing Then
									dr = dt.Rows.Cast(Of DataRow).Select(Function(drow) drow).Where(Function(drow) drow.Field(Of Integer?)(Fields.Grid_Columns.TaxSelfEmploymentVehicleID.ColumnName) = field_TAXSELFEMPLOYMENTVEHICLEID).Select(Function(drow) drow).FirstOrDefault
									If dr Is Nothing Then
										'Skip row if error data but row deleted
										Dim message = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
										' Keeps the error text from its first '*' onward. For
										' example, ID 42 with "Save failed *Plate required" gives
										' "TaxSelfEmploymentVehicleID: 42", then "*Plate required"
										' on the next line.
										failedRows.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.TaxSelfEmploymentVehicleID.ColumnName, field_TAXSELFEMPLOYMENTVEHICLEID, ControlChars.NewLine, $"{message.Substring(message.IndexOf("*"c))}{ControlChars.NewLine}" & ""))
									Else
										dt.Rows(dt.Rows.IndexOf(dr)).ItemArray = row.ItemArray
									End If
								Else
									dr = dt.NewRow
									dr.ItemArray = row.ItemArray
									dt.Rows.InsertAt(dr, 0)
								End If
							Next
							If failedRows.Count > 0 Then
								MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{ControlChars.NewLine & ControlChars.NewLine}Rows affected:{ControlChars.NewLine & ControlChars.NewLine}{String.Join(ControlChars.NewLine, failedRows.ToArray)}", False)
							End If

							'Set Error Button Visibility
							If .Grid.ErrorData.Rows.Count > failedRows.Count Then
								Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.On_Locked
							Else
								Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden_Invisible
							End If

							'Set IsDirty (Leaves the Grid open if there are recent errors)
							.Grid.IsDirty = True

						Else
							'Set Error Button Visibility
							Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden_Invisible

							'Set IsDirty (Does not leave the Grid open if there are no errors)
							.Grid.IsDirty = False
						End If

						' Cleared so the next refresh does not merge the same errors again.
						.Grid.ErrorData = Nothing
						'Update Grid
						.Grid.RefreshGrid(dt, Nothing)

						'Reapply DesignPermission as this gets overwritten during the grid refresh
						.Grid.ControlPermissions.DesignPermissionType = Security.PermissionType.Full_ReadWrite
					Else
						' Without a tax return there is nothing to list, so the grid is hidden.
						.Grid.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden_Invisible
					End If
					.Grid.ControlPermissions.ApplyPermissionType()
				Catch ex As ScreenDataException
					_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
				Catch ex As Exception
					_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
				Finally
					' Runs on every path, so an abort flag that was set before this method also
					' raises the critical-error screen.
					If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
				End Try
			End With
		End Sub

#End Region

#Region "TabPage: Main Tab Filter"

		Public Sub RefreshTabFilters_MainTab()
			Try
				With _cfg.Fields
					If Not _cfg.IsInitialised Then
						' Clearing the selection on the first refresh makes the check below pick
						' the first business.
						.Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue = Nothing
					End If

					' Reloads the business list on every call, so the combo reflects the current
					' tax return.
					TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM = RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.Get(.TaxReturnID, Nothing, False, True, Nothing)
					If Not TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM, False, False)

					WFSV.IsSuppressEvents = True
					.Main_TaxSelfEmploymentIDFilterComboBox.Initialize(TAB_MAIN_FILTER_DATA.TaxSelfEmploymentID_CACHEITEM.Data, TaxSelfEmployment_USSimpleList.Fields.TAXSELFEMPLOYMENTID, TaxSelfEmployment_USSimpleList.Fields.BUSINESSFULLNAME)
					WFSV.IsSuppressEvents = False

					' Runs after suppression is lifted, so selection-change handlers can react to
					' the default choice.
					If .Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue Is Nothing Then .Main_TaxSelfEmploymentIDFilterComboBox.SelectFirstItem()

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#End Region

#Region "TabPage: Main Tab Filter Validation"

		''' <summary>
		''' Has no filter rules and always returns True.
		''' </summary>
		Public Function MainTabFilters_IsValid() As Boolean
			With _cfg.Fields
				Return True

			End With
		End Function

#End Region

	End Class

End Namespace
