' Binds a tax return's alimony-paid answer to its editor screen, and binds a grid of alimony-paid
' rows to the same screen. RefreshControls reads the tax return's main row into the shared
' SCREENDATA. It then copies that row's values into the workspace fields held on the
' configuration, fills the yes/no combo box and selects the stored answer, with control events
' suppressed while it does so. Refresh_Grid loads the list for the same tax return and merges back
' error rows still held on the grid. Main_Save writes the chosen answer back, and IsDirty is
' cleared after each refresh and each successful save.
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers

Namespace TaxReturn_AlimonyPaid.Editor

	Public Class DataBinder

#Region "Global Objects"
		''' <summary>
		''' Supplies the workspace fields, spawn parameters and abort-and-close state that every
		''' method here reads or writes.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Set False again at the end of each RefreshControls and after each successful save, so it
		''' only reflects changes made since then.
		''' </summary>
		Private _IsDirty As Boolean = False

		Public Property IsDirty As Boolean
			Get
				Return _IsDirty
			End Get
			Set(value As Boolean)
				_IsDirty = value
			End Set
		End Property

#End Region

#Region "Constructor"

		Public Sub New(configuration As Configuration)
			_cfg = configuration

			IsDirty = False
		End Sub

#End Region

#Region "Data Binding"

		''' <summary>
		''' Leaves SCREENDATA.CacheItem as Nothing when no tax return is selected, which is why
		''' every later read of it in RefreshControls is guarded by the same TaxReturnID check.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .TaxReturnID IsNot Nothing Then
					'*****************************************************************************************
					'* MAIN DATA ITEM:
					'*****************************************************************************************
					Dim cacheItem As CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.Get(.TaxReturnID, Nothing)
					' A failed fetch and a result that is not exactly one row both raise
					' ScreenDataException, but the row-count case passes True as the second
					' argument to tell them apart.
					If Not cacheItem.Success Then
						Throw New TELRAREL.Common.Structures.ScreenDataException(cacheItem, False, False)
					ElseIf Not cacheItem.IsSingleRow Then
						Throw New TELRAREL.Common.Structures.ScreenDataException(cacheItem, True, False)
					End If
					SCREENDATA.CacheItem = cacheItem

				Else
					'*****************************************************************************************
					'* MAIN DATA ITEM:
					'*****************************************************************************************
					SCREENDATA.CacheItem = Nothing

				End If
			End With
		End Sub

		Public Sub RefreshControls()
			With _cfg.Fields
				' Controls are set in code below, so events are held off until the workspace and
				' controls agree, and the flag is restored on both exit paths.
				WFSV.IsSuppressEvents = True
				If Not _cfg.IsInitialised Then
					'SCAFFALODING WORKSPACE STATE AND generic editor FIELDS (DO NOT REMOVE OR RE-ORDER)
					.ClientID = Nothing
					' These resets run only on the first refresh, before the configuration is
					' initialised, so later refreshes keep the current workspace values.
					.HasTaxAlimony_Paid = False
					.IsNotValidNationality = False
					.TaxReturnID = Nothing
					.TaxReturnStatusID_IsFinal = False

					'*****************************************************************************************
					'* INITIALISATION WORKSPACE STATE
					'*****************************************************************************************
					.AlimonyPaidYNAnswerIDComboBox.SelectedValue = Nothing
					' The reset above is immediately replaced by the tax return passed in when the
					' screen was spawned; later refreshes reuse whatever ID is current, for
					' example one assigned by Main_Save.
					.TaxReturnID = _cfg.SpawnParameters.TaxReturnID

				End If

				LoadScreenData()

				' When the configuration is flagged to abort and close, the method leaves before
				' touching any control, but only after turning events back on.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Return

				End If

				'*****************************************************************************************
				'* COPY MAIN DATA ITEM INTO WORKSPACE STATE:
				'*****************************************************************************************
				If .TaxReturnID IsNot Nothing Then
					' Each copy is skipped when no tax return is selected, because CacheItem is
					' Nothing in that case.
					.ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyPaid.Fields.CLIENTID, True)
				End If
				If .TaxReturnID IsNot Nothing Then
					.HasTaxAlimony_Paid = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyPaid.Fields.HASTAXALIMONY_PAID, True)
				End If
				If .TaxReturnID IsNot Nothing Then
					.IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyPaid.Fields.ISNOTVALIDNATIONALITY, True)
				End If
				If .TaxReturnID IsNot Nothing Then
					.TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyPaid.Fields.TAXRETURNSTATUSID_ISFINAL, True)
				End If

				'*****************************************************************************************
				'* INITIALISE COMBOBOX'S FROM COMBOBOX DATA (MUST BE BEFORE WORKSPACE IS COPIED INTO CONTROLS):
				'*****************************************************************************************
				SCREENDATA.AlimonyPaidYNAnswerIDComboBox_CACHEITEM = TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
				' A failed lookup aborts the refresh with ScreenDataException, and the combo box
				' is only given its ID and name columns when the data arrived.
				If Not SCREENDATA.AlimonyPaidYNAnswerIDComboBox_CACHEITEM.Success Then
					Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.AlimonyPaidYNAnswerIDComboBox_CACHEITEM, False, False)
				Else
					.AlimonyPaidYNAnswerIDComboBox.Initialize(SCREENDATA.AlimonyPaidYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)
				End If

				'*****************************************************************************************
				'* COPY MAIN DATA ITEM INTO CONTROLS:
				'*****************************************************************************************

				If .TaxReturnID IsNot Nothing Then
					' Selecting by the stored answer ID picks the matching combo box item; a null
					' ID leaves the combo box with no selection.
					.AlimonyPaidYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyPaid.Fields.ALIMONYPAIDYNANSWERID, True)
				End If

				WFSV.IsSuppressEvents = False

				'**************************************************************
				'* FIXING THE DIRTY FLAG
				'**************************************************************
				IsDirty = False

			End With
		End Sub

		Public Sub SetControlInitialValues()
		End Sub

		Public Sub Refresh_Grid()
			With _cfg.Fields

				Try
					If .TaxReturnID IsNot Nothing Then
						' Success enables the grid at runtime; a failure is thrown and handled by
						' the Catch blocks below, which set abort-and-close.
						Grid_DATA.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidList.Get(.TaxReturnID)
						If Not Grid_DATA.CacheItem.Success Then
							Throw New TELRAREL.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
						Else
							.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.ENABLED
						End If

						Dim data As DataTable = Grid_DATA.CacheItem.Data

						'*****************************************************************************************
						'* ADD MISSING DESIGN-TIME ONLY COLUMNS:
						'*****************************************************************************************
						data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
						data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

						'*****************************************************************************************
						'* MERGE GRID WITH ANY DATAROWS THAT HAVE AN ERROR FLAG:
						'*****************************************************************************************
						If .Grid.ErrorData IsNot Nothing Then
							Dim errorList As New List(Of String)

							'Copy error rows back into the main grid:
							For Each eRow As DataRow In .Grid.ErrorData.Rows
								' Error rows are matched to fetched rows by this key; a row with
								' no key is a new, unsaved row.
								Dim rowTaxAlimonyID As Integer? = eRow.Field(Of Integer?)(Fields.Grid_Columns.TaxAlimonyID.ColumnName)
								If rowTaxAlimonyID IsNot Nothing Then
									Dim match = From row As DataRow In data.Rows
										  Where row.Field(Of Integer?)(Fields.Grid_Columns.TaxAlimonyID.ColumnName) = rowTaxAlimonyID
										  Select row
									' A keyed error row with no fetched counterpart cannot be
									' shown, so it is reported instead: the key column name and
									' ID, then its error text from the first '*' onward.
									If Not match.Any Then
										Dim errorText As String = eRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
										errorList.Add($"{Fields.Grid_Columns.TaxAlimonyID.ColumnName}: {rowTaxAlimonyID}{vbNewLine}{If(errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine, "")}")
									Else
										Dim idx As Integer = data.Rows.IndexOf(match(0))
										' Overwriting the whole fetched row keeps the user's
										' failed edits and error flag in place of the stored
										' values.
										data.Rows(idx).ItemArray = eRow.ItemArray
									End If
								Else
									Dim newrow As DataRow = data.NewRow
									newrow.ItemArray = eRow.ItemArray
									' New rows go to the top of the grid so they are visible
									' first.
									data.Rows.InsertAt(newrow, 0)
								End If
							Next
							If errorList.Count > 0 Then
								MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, errorList.ToArray)}", False)
							End If

							' The error button is shown read-only when at least one error row
							' landed in the grid. For example, 3 error rows with 1 unmatched gives
							' 3 > 1, so the button is shown; 2 rows with both unmatched gives 2 >
							' 2, so it is hidden.
							If .Grid.ErrorData.Rows.Count > errorList.Count Then
								Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.READONLY

							Else
								Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HIDE

							End If
							' Restored error rows still hold unsaved edits, so the grid is marked
							' dirty.
							.Grid.IsDirty = True
						Else
							Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HIDE
							.Grid.IsDirty = False
						End If
						' Cleared so the same error rows are not merged again on the next refresh.
						.Grid.ErrorData = Nothing

						'*****************************************************************************************
						'* BIND WORKSPACE DATA TABLE/CACHEITEM TO GRID:
						'*****************************************************************************************
						.Grid.RefreshGrid(data, Nothing)
						.Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ENABLED
					Else
						'*****************************************************************************************
						'* WE HAVENT SELECTED AN ENTITY SO SET GRID TO DISABLE
						'*****************************************************************************************
						.Grid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HIDE
					End If

					'IMPORTANT - THIS SORTS OUT THE EDITING STATES ON CONTROLS THAT MUST BE EDITABLE:
					.Grid.ControlPermissions.ApplyPermissionType()
				Catch exSD As TELRAREL.Common.Structures.ScreenDataException
					' Screen-data failures pass their message, parameter text and user message on,
					' while any other exception passes only the exception itself.
					_cfg.SetAbortAndClose(exSD, exSD.Message, exSD.ParameterText, exSD.UserErrorMessage, Nothing)

				Catch ex As Exception
					_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

				Finally
					' The critical-error screen also runs when the abort flag was already set
					' before this call, not only when one of the Catch blocks above set it.
					If _cfg.IsAbortAndClose Then
						MainForm.ScreenCriticalError(_cfg)
					End If
				End Try
			End With
		End Sub
#End Region

		'********************************************************************************
		'* GRID DATA SAVING
		'********************************************************************************
		Public Function Main_PreSave() As Boolean
			With _cfg.Fields

				Dim errList As New List(Of String)

				' Any collected messages are shown together, one per line, and the function
				' returns True only when the list is empty.
				If errList.Count > 0 Then
					MessageBoxHelper.ShowOK(String.Join(vbNewLine, errList), False)
				End If

				Return errList.Count = 0

			End With
		End Function

		'********************************************************************************
		'* SAVE LOGIC
		'********************************************************************************
		Public Function Main_Save() As Boolean
			With _cfg.Fields

				' Passes the current TaxReturnID and selected answer; on success the returned
				' value becomes the TaxReturnID, so a later refresh loads that row.
				Dim result = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.Save(.TaxReturnID, .AlimonyPaidYNAnswerIDComboBox.SelectedValue, Nothing, Nothing)
				If result.Success Then
					.TaxReturnID = result.ReturnValue

					IsDirty = False

				Else
					' Only non-validation failures are logged, but the user sees the error message
					' in both cases.
					If result.IsNotValidation Then
						MainForm.LogScreenProcResultError(result)
					End If

					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If

				' Recorded after both success and failure, so it always reflects the latest save
				' attempt.
				_cfg.HasRowVersionValidation = result.HasRowVersionValidation

				Return result.Success
			End With
		End Function

	End Class

End Namespace
