' Loads one tax return's US-tax-paid record into the editor's fields and yes/no combo boxes, fills
' the IRS and US state payment grids for that return, and saves the three answers back.
' RefreshControls resets the fields on the first pass and takes TaxReturnID from the spawn
' parameters, then LoadScreenData puts the single row into SCREENDATA.CacheItem, and every later
' read takes its values from there. Each grid refresh fetches its own list for the return, adds
' bookkeeping columns, merges in any rows held in the grid's ErrorData, and routes failures to
' abort-and-close. Main_Save sends the TaxReturnID and the selected answers, keeps the returned
' ID, and clears IsDirty, which RefreshControls also clears after loading.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace TaxReturn_USTaxPaid.Editor

	''' <summary>
	''' Keeps no screen data of its own beyond the configuration and the dirty flag; all values it
	''' reads or writes live on _cfg.Fields, SCREENDATA or the grid DATA holders.
	''' </summary>
	Public Class DataBinder

		''' <summary>
		''' Set once in the constructor; its Fields carry the control references and key values that
		''' every method here reads and writes.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration
			' Starts clean; RefreshControls and a successful Main_Save also clear it.
			_IsDirty = False
		End Sub

#Region " Cached Data "
#End Region

#Region " ScreenData "

		''' <summary>
		''' Throws ScreenDataException when the fetch fails, and again when the result is not a
		''' single row, with the second flag True only in that row-count case. The caller must run
		''' this after TaxReturnID is set, because the ID decides whether a row is fetched at all.
		''' </summary>
		Private Sub LoadScreenData()

			With _cfg.Fields

				If .TaxReturnID IsNot Nothing Then

					Dim screenCacheItem As CacheItem = RENNONOR.DataLayer.TaxReturn_USTaxPaid.Get(.TaxReturnID, Nothing)
					If screenCacheItem.Success = False Then
						Throw New ScreenDataException(screenCacheItem, False, False)
					ElseIf screenCacheItem.IsSingleRow = False Then
						Throw New ScreenDataException(screenCacheItem, True, False)
					End If
					SCREENDATA.CacheItem = screenCacheItem

				Else
					' Cleared so that a row from an earlier return cannot be read; every later
					' read of CacheItem is guarded by the same TaxReturnID check.
					SCREENDATA.CacheItem = Nothing
				End If

			End With

		End Sub

		''' <summary>
		''' Fills all screen fields and combo boxes from the loaded row. A failed drop-down fetch
		''' throws out of this method rather than being caught here.
		''' </summary>
		Public Sub RefreshControls()

			With _cfg.Fields

				' Events stay off while values are pushed into controls, so change handlers do not
				' fire during the load; both exit paths switch them back on.
				WFSV.IsSuppressEvents = True

				' The reset and the spawn parameter ID are applied only before initialisation;
				' later refreshes keep the current TaxReturnID, such as one set by Main_Save.
				If _cfg.IsInitialised = False Then

					.ClientID = Nothing
					.HasTaxPayment_IRS = False
					.HasTaxPayment_USState = False
					.IsNotValidNationality = False
					.TaxReturnID = Nothing
					.TaxReturnStatusID_IsFinal = False
					.IRSYNAnswerIDComboBox.SelectedValue = Nothing
					.USStateTaxYNAnswerIDComboBox.SelectedValue = Nothing
					.USTaxPriorYearOverpaymentAmtTextBox.Value = Nothing
					.USTaxYNAnswerIDComboBox.SelectedValue = Nothing

					.TaxReturnID = _cfg.SpawnParameters.TaxReturnID

				End If

				LoadScreenData()

				' Stops before any cached value is read once the configuration has been flagged to
				' abort, re-enabling events first.
				If _cfg.IsAbortAndClose = True Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If

				'--------------------------------

				'-- SINGLE ROW (ALL): SCREENDATA.CacheItem
				If .TaxReturnID IsNot Nothing Then
					' With no TaxReturnID these flags keep the defaults set above (False, or
					' Nothing for ClientID), since there is no cached row to read.
					.ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_USTaxPaid.Fields.CLIENTID, True)
				End If
				If .TaxReturnID IsNot Nothing Then
					.HasTaxPayment_IRS = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_USTaxPaid.Fields.HASTAXPAYMENT_IRS, True)
				End If
				If .TaxReturnID IsNot Nothing Then
					.HasTaxPayment_USState = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_USTaxPaid.Fields.HASTAXPAYMENT_USSTATE, True)
				End If
				If .TaxReturnID IsNot Nothing Then
					.IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_USTaxPaid.Fields.ISNOTVALIDNATIONALITY, True)
				End If
				If .TaxReturnID IsNot Nothing Then
					.TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_USTaxPaid.Fields.TAXRETURNSTATUSID_ISFINAL, True)
				End If

				'----------
				'-- DROP DOWN LISTS: INITIALISE AND POPULATE

				SCREENDATA.IRSYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(
										False,
										Nothing,
										True,
										Nothing
									)
				' Each combo gets its own yes/no list fetched with the same arguments. The saved
				' answer ID is applied only after Initialize has bound the list by ID and name, so
				' that the value can match an item.
				If SCREENDATA.IRSYNAnswerIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.IRSYNAnswerIDComboBox_CACHEITEM, False, False)
				.IRSYNAnswerIDComboBox.Initialize(SCREENDATA.IRSYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
				If .TaxReturnID IsNot Nothing Then .IRSYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_USTaxPaid.Fields.IRSYNANSWERID, True)

				SCREENDATA.USStateTaxYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(
										False,
										Nothing,
										True,
										Nothing
									)
				If SCREENDATA.USStateTaxYNAnswerIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.USStateTaxYNAnswerIDComboBox_CACHEITEM, False, False)
				.USStateTaxYNAnswerIDComboBox.Initialize(SCREENDATA.USStateTaxYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
				If .TaxReturnID IsNot Nothing Then .USStateTaxYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_USTaxPaid.Fields.USSTATETAXYNANSWERID, True)

				' Only displayed; Main_Save does not send this amount.
				If .TaxReturnID IsNot Nothing Then .USTaxPriorYearOverpaymentAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.TaxReturn_USTaxPaid.Fields.USTAXPRIORYEAROVERPAYMENTAMT, True)

				SCREENDATA.USTaxYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(
										False,
										Nothing,
										True,
										Nothing
									)
				If SCREENDATA.USTaxYNAnswerIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.USTaxYNAnswerIDComboBox_CACHEITEM, False, False)
				.USTaxYNAnswerIDComboBox.Initialize(SCREENDATA.USTaxYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
				If .TaxReturnID IsNot Nothing Then .USTaxYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_USTaxPaid.Fields.USTAXYNANSWERID, True)

				'--------------------------------

				WFSV.IsSuppressEvents = False
				' The values above were set by code rather than by the user, so the screen starts
				' with no pending changes.
				IsDirty = False

			End With

		End Sub

		Public Sub SetControlInitialValues()
			'-- value can be set on the control within the Designer Property Grid, this is the default
			'---- setting 'Initial Value(PropertyBinder)' to False, preserves this for when not applicable to the screen or relevant to UserControl
		End Sub

#End Region

#Region " Control: Load "

		''' <summary>
		''' Loads the IRS payment rows for the current return into the grid and restores any error
		''' rows held from before.
		''' </summary>
		Public Sub Refresh_TaxPayment_IRSGrid()

			With _cfg.Fields

				Try

					' A new return has no payments to list, so the grid is disabled. Exit Sub
					' still runs the Finally block, which applies that permission.
					If .TaxReturnID Is Nothing Then
						.TaxPayment_IRSGrid.ControlPermissions.DesignPermissionType = PermissionType.Disabled
						Exit Sub
					End If

					TaxPayment_IRSGrid_DATA.CacheItem = RENNONOR.DataLayer.TaxPayment_IRSList.Get(.TaxReturnID)
					If TaxPayment_IRSGrid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(TaxPayment_IRSGrid_DATA.CacheItem, False, False)

					'----------

					.TaxPayment_IRSGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

					' Bookkeeping columns are added with defaults (valid True, deleted, changed
					' and error False, empty text), so every loaded row starts valid and
					' unchanged.
					Dim dt As DataTable = TaxPayment_IRSGrid_DATA.CacheItem.Data
					dt.Columns.Add(New DataColumn(Fields.TaxPayment_IRSGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					dt.Columns.Add(New DataColumn(Fields.TaxPayment_IRSGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					dt.Columns.Add(New DataColumn(Fields.TaxPayment_IRSGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					dt.Columns.Add(New DataColumn(Fields.TaxPayment_IRSGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					dt.Columns.Add(New DataColumn(Fields.TaxPayment_IRSGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

					' Rows held in ErrorData are merged over the fresh list so that their values
					' and error state show again.
					If .TaxPayment_IRSGrid.ErrorData IsNot Nothing Then
						Dim notDisplayed As New List(Of String)
						For Each errRow As DataRow In .TaxPayment_IRSGrid.ErrorData.Rows
							' Each error row is handled in one of three ways. A row with no
							' TaxPaymentID is inserted at the top as a new row. A row whose ID is
							' in the fresh list overwrites the first match in full. A row whose ID
							' has gone is reported instead.
							Dim taxPaymentID As Integer? = errRow.Field(Of Integer?)(Fields.TaxPayment_IRSGrid_Columns.TaxPaymentID.ColumnName)
							If taxPaymentID IsNot Nothing Then
								Dim existingRows = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.TaxPayment_IRSGrid_Columns.TaxPaymentID.ColumnName) = taxPaymentID Select row
								If Not existingRows.Any Then
									Dim errText As String = errRow.Field(Of String)(Fields.TaxPayment_IRSGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									' For example, ID 42 with the error text "Amount * must be
									' positive" gives the column name, ": 42", a line break and "*
									' must be positive", because the text is cut from its first
									' asterisk.
									notDisplayed.Add(
										Fields.TaxPayment_IRSGrid_Columns.TaxPaymentID.ColumnName & ": " & taxPaymentID & Chr(13) & Chr(10) & errText.Substring(errText.IndexOf("*"c)) & Chr(13) & Chr(10) & ""
									)
								Else
									dt.Rows(dt.Rows.IndexOf(existingRows(0))).ItemArray = errRow.ItemArray
								End If
							Else
								Dim newRow As DataRow = dt.NewRow()
								newRow.ItemArray = errRow.ItemArray
								dt.Rows.InsertAt(newRow, 0)
							End If
						Next
						If notDisplayed.Count > 0 Then
							MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & Chr(13) & Chr(10) & "" & Chr(13) & Chr(10) & "Rows affected:" & Chr(13) & Chr(10) & "" & Chr(13) & Chr(10) & "" & String.Join(Chr(13) & Chr(10), notDisplayed.ToArray), False)
						End If
						' For example, 3 error rows with 1 not displayed gives 3 > 1, so the error
						' button is enabled. 2 rows with 2 not displayed hides it, because no row
						' on the grid carries an error.
						If .TaxPayment_IRSGrid.ErrorData.Rows.Count > notDisplayed.Count Then
							Fields.TaxPayment_IRSGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Enabled
						Else
							Fields.TaxPayment_IRSGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						End If
						' The grid counts as dirty whenever error rows were merged, even if none
						' of them could be shown.
						.TaxPayment_IRSGrid.IsDirty = True
					Else
						Fields.TaxPayment_IRSGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						.TaxPayment_IRSGrid.IsDirty = False
					End If
					' Cleared so that the next refresh does not merge the same rows a second time.
					.TaxPayment_IRSGrid.ErrorData = Nothing

					.TaxPayment_IRSGrid.RefreshGrid(dt, Nothing)

					' Enabled only after the data has been bound; an exception before this point
					' leaves the earlier permission in place.
					.TaxPayment_IRSGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled

				Catch ex As ScreenDataException
					' Failures go to SetAbortAndClose, with the exception's own details passed
					' only for ScreenDataException. The Finally block then raises the
					' critical-error screen once the flag is set, and applies the grid permission
					' on every path.
					_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USTaxPaid\TaxReturn_USTaxPaid.Editor\DataBinder.vb", "Refresh_TaxPayment_IRSGrid")
				Catch ex As Exception
					_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USTaxPaid\TaxReturn_USTaxPaid.Editor\DataBinder.vb", "Refresh_TaxPayment_IRSGrid")
				Finally
					If _cfg.IsAbortAndClose = True Then MainForm.ScreenCriticalError(_cfg)
					.TaxPayment_IRSGrid.ControlPermissions.ApplyPermissionType()

				End Try

			End With

		End Sub

		''' <summary>
		''' Mirrors the IRS grid refresh for US state payments, with its own list fetch, DATA
		''' holder, columns and error button; changes to one usually belong in both.
		''' </summary>
		Public Sub Refresh_TaxPayment_USStateGrid()

			With _cfg.Fields

				Try

					If .TaxReturnID Is Nothing Then
						.TaxPayment_USStateGrid.ControlPermissions.DesignPermissionType = PermissionType.Disabled
						Exit Sub
					End If

					' The list is fetched by the current TaxReturnID, which the check above
					' guarantees is set.
					TaxPayment_USStateGrid_DATA.CacheItem = RENNONOR.DataLayer.TaxPayment_USStateList.Get(.TaxReturnID)
					If TaxPayment_USStateGrid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(TaxPayment_USStateGrid_DATA.CacheItem, False, False)

					'----------

					.TaxPayment_USStateGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

					Dim dt As DataTable = TaxPayment_USStateGrid_DATA.CacheItem.Data
					dt.Columns.Add(New DataColumn(Fields.TaxPayment_USStateGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					dt.Columns.Add(New DataColumn(Fields.TaxPayment_USStateGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					dt.Columns.Add(New DataColumn(Fields.TaxPayment_USStateGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					dt.Columns.Add(New DataColumn(Fields.TaxPayment_USStateGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					dt.Columns.Add(New DataColumn(Fields.TaxPayment_USStateGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

					If .TaxPayment_USStateGrid.ErrorData IsNot Nothing Then
						Dim notDisplayed As New List(Of String)
						For Each errRow As DataRow In .TaxPayment_USStateGrid.ErrorData.Rows
							Dim taxPaymentID As Integer? = errRow.Field(Of Integer?)(Fields.TaxPayment_USStateGrid_Columns.TaxPaymentID.ColumnName)
							If taxPaymentID IsNot Nothing Then
								Dim existingRows = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.TaxPayment_USStateGrid_Columns.TaxPaymentID.ColumnName) = taxPaymentID Select row
								If Not existingRows.Any Then
									Dim errText As String = errRow.Field(Of String)(Fields.TaxPayment_USStateGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									notDisplayed.Add(
										Fields.TaxPayment_USStateGrid_Columns.TaxPaymentID.ColumnName & ": " & taxPaymentID & Chr(13) & Chr(10) & errText.Substring(errText.IndexOf("*"c)) & Chr(13) & Chr(10) & ""
									)
								Else
									dt.Rows(dt.Rows.IndexOf(existingRows(0))).ItemArray = errRow.ItemArray
								End If
							Else
								Dim newRow As DataRow = dt.NewRow()
								newRow.ItemArray = errRow.ItemArray
								dt.Rows.InsertAt(newRow, 0)
							End If
						Next
						If notDisplayed.Count > 0 Then
							MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & Chr(13) & Chr(10) & "" & Chr(13) & Chr(10) & "Rows affected:" & Chr(13) & Chr(10) & "" & Chr(13) & Chr(10) & "" & String.Join(Chr(13) & Chr(10), notDisplayed.ToArray), False)
						End If
						If .TaxPayment_USStateGrid.ErrorData.Rows.Count > notDisplayed.Count Then
							Fields.TaxPayment_USStateGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Enabled
						Else
							Fields.TaxPayment_USStateGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						End If
						.TaxPayment_USStateGrid.IsDirty = True
					Else
						Fields.TaxPayment_USStateGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						.TaxPayment_USStateGrid.IsDirty = False
					End If
					' Cleared so that the same error rows are not merged again on the next
					' refresh.
					.TaxPayment_USStateGrid.ErrorData = Nothing

					.TaxPayment_USStateGrid.RefreshGrid(dt, Nothing)

					.TaxPayment_USStateGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled

				Catch ex As ScreenDataException
					_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USTaxPaid\TaxReturn_USTaxPaid.Editor\DataBinder.vb", "Refresh_TaxPayment_USStateGrid")
				Catch ex As Exception
					_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USTaxPaid\TaxReturn_USTaxPaid.Editor\DataBinder.vb", "Refresh_TaxPayment_USStateGrid")
				Finally
					If _cfg.IsAbortAndClose = True Then MainForm.ScreenCriticalError(_cfg)
					.TaxPayment_USStateGrid.ControlPermissions.ApplyPermissionType()

				End Try

			End With

		End Sub

#End Region

#Region " Control: PreSave "
#End Region

#Region " Control: PostSave "
#End Region

#Region " Main: PreSave "

		''' <summary>
		''' Returns True only when no validation messages were collected. Otherwise it shows them
		''' joined one per line and returns False, so the caller can stop before Main_Save.
		''' </summary>
		Public Function Main_PreSave() As Boolean

			With _cfg.Fields

				Dim allErrs As New List(Of String)

				'-- present the validation error message if any exist
				If allErrs.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(Chr(13) & Chr(10), allErrs.ToArray()), False)

				Return (allErrs.Count = 0)

			End With

		End Function

#End Region

#Region " Main: Save "

		''' <summary>
		''' Sends the TaxReturnID and the three combo selections, with the last two arguments
		''' Nothing. On success the returned value becomes TaxReturnID, so a later RefreshControls
		''' loads the saved row.
		''' </summary>
		Public Function Main_Save() As Boolean

			Dim saveResult As ProcResult

			With _cfg.Fields
				saveResult = RENNONOR.DataLayer.TaxReturn_USTaxPaid.Save(.TaxReturnID, .USTaxYNAnswerIDComboBox.SelectedValue, .IRSYNAnswerIDComboBox.SelectedValue, .USStateTaxYNAnswerIDComboBox.SelectedValue, Nothing, Nothing)
				If saveResult.Success = True Then
					.TaxReturnID = saveResult.ReturnValue
					IsDirty = False
				Else
					' Only failures that are not validation failures are logged, but the user
					' message is shown in either case.
					If saveResult.IsNotValidation Then MainForm.LogScreenProcResultError(saveResult, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USTaxPaid\TaxReturn_USTaxPaid.Editor\DataBinder.vb", "Main_Save")
					MessageBoxHelper.ShowOK(saveResult.UserErrorMessage(Nothing, Nothing), False)
				End If
			End With

			' Copied whether or not the save succeeded, so the configuration always reflects the
			' latest save attempt.
			_cfg.HasRowVersionValidation = saveResult.HasRowVersionValidation

			Return saveResult.Success

		End Function

#End Region

#Region " IsDirty "
		''' <summary>
		''' Backing field, reset by the constructor, RefreshControls and a successful save; nothing
		''' in this class sets it to True.
		''' </summary>
		Private _IsDirty As Boolean
		Public Property IsDirty As Boolean
			Get
				Return _IsDirty
			End Get
			Set(ByVal value As Boolean)
				_IsDirty = value
			End Set
		End Property
#End Region

	End Class

End Namespace
