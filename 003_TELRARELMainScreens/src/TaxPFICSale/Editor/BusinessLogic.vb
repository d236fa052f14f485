' Runs the editor screen for one sale of a PFIC holding, holding no data itself and working
' through the shared Configuration it is given. Field-change handlers mark the DataBinder dirty
' and call Main_RefreshControlPermissions, which uses Main_IsValid to decide whether Save is
' offered. RefreshState locks inputs from a State snapshot built by GetState, and picking a PFIC
' loads its flags that drive both. Event handlers catch every exception into the configuration's
' abort flag and then call MainForm.ScreenCriticalError, while the button handlers hand saving and
' deleting to the DataBinder and set the dialog's result.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos

Namespace TaxPFICSale.Editor
	Public Class BusinessLogic

		''' <summary>
		''' Shared screen context: fields, data binder, dialog form and the abort flags every
		''' handler checks.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property
		''' <summary>
		''' Last snapshot from GetState, replaced on each RefreshState call.
		''' </summary>
		Private _currentState As State

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		Sub KeyDown(e As KeyEventArgs)
			Try
				With _cfg
					' Select Case True runs only the first matching case. F7 and F8 move focus
					' backward and forward, F11 and F12 only highlight a button, and Alt+C and
					' Alt+S actually run Cancel or Save.
					Select Case True
						Case e.KeyCode = Keys.F7
							_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

						Case e.KeyCode = Keys.F8
							_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

						Case e.KeyCode = Keys.F12
							_cfg.Fields.MainSaveButton.Highlight()

						Case e.Alt And e.KeyCode = Keys.S
							' The shortcut obeys the same permission as a click, so Alt+S does
							' nothing while Save is hidden or locked.
							If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Permitted Then
								.Fields.MainSaveButton.Select()
								.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
							End If

						Case e.KeyCode = Keys.F11
							_cfg.Fields.MainCancelButton.Highlight()

						Case e.Alt And e.KeyCode = Keys.C
							If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Permitted Then
								.Fields.MainCancelButton.Select()
								.BusinessLogic.CancelButton_Click(Nothing, Nothing)
							End If

					End Select
				End With

			Catch ex As ScreenDataException
				' Screen data errors carry user-facing text and parameters; any other exception is
				' recorded with no extra text.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				' Runs on success too, so a screen already flagged to abort is still closed here.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Sub TaxPFICID_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					' Whatever the selection, the purchase value is cleared when the PFIC changes.
					If Not .TaxPFICID.HasValue Then .PurchaseValueTextBox.Value = Nothing

					If .TaxPFICID.HasValue Then .PurchaseValueTextBox.Value = Nothing

					' Each flag comes from its own lookup of the selected PFIC; with no PFIC every
					' flag falls back to False and the full name is cleared.
					If .TaxPFICID.HasValue Then .MarkToMarket_IsNo = RENNONOR.DataLayer.TaxPFIC_SimpleList.Get(.TaxPFICID).GetSingleValue(Of Boolean)(TaxPFIC_SimpleList.Fields.MARKTOMARKET_ISNO) Else .MarkToMarket_IsNo = False
					' Called at once so the Purchase Value label's required marker tracks the flag
					' just loaded; Main_IsValid reads the same flag.
					MarkToMarket_IsNo_TextChanged(sender, e)

					If .TaxPFICID.HasValue Then .MarkToMarket_IsNotNo = RENNONOR.DataLayer.TaxPFIC_SimpleList.Get(.TaxPFICID).GetSingleValue(Of Boolean)(TaxPFIC_SimpleList.Fields.MARKTOMARKET_ISNOTNO) Else .MarkToMarket_IsNotNo = False
					If .TaxPFICID.HasValue Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxPFIC_SimpleList.Get(.TaxPFICID).GetSingleValue(Of Boolean)(TaxPFIC_SimpleList.Fields.TAXRETURNSTATUSID_ISFINAL) Else .TaxReturnStatusID_IsFinal = False
					If .TaxPFICID.HasValue Then .TaxPFICFullNameTextBox.Value = RENNONOR.DataLayer.TaxPFIC_SimpleList.Get(.TaxPFICID).GetSingleValue(Of String)(TaxPFIC_SimpleList.Fields.TAXPFICFULLNAME) Else .TaxPFICFullNameTextBox.Value = Nothing
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub PurchaseValueTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					' Every edit marks the record dirty before permissions are recomputed, which
					' is what lets Save appear.
					_cfg.DataBinder.IsDirty = True

					Main_RefreshControlPermissions(Nothing)
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub SaleDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True

					Main_RefreshControlPermissions(Nothing)
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub SaleNoOfUnitsTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True

					Main_RefreshControlPermissions(Nothing)
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub SaleValueTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True

					Main_RefreshControlPermissions(Nothing)
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub SoldInFullYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True

					Main_RefreshControlPermissions(Nothing)
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub MarkToMarket_IsNo_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					' The trailing asterisk marks Purchase Value as required, matching the rule in
					' Main_IsValid.
					If .MarkToMarket_IsNo Then
						.PurchaseValueTextBox_Label.Caption = "Purchased Units Value: *"
					Else
						.PurchaseValueTextBox_Label.Caption = "Purchased Units Value: "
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

#Region " Main Form Validation"

		Public Sub Main_RefreshControlPermissions(Optional userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional gridName As String = Nothing)
			With _cfg.Fields
				' Save is offered only when there are unsaved edits and all required fields are
				' filled. For example, a new sale with all fields entered gives dirty True and
				' valid True, so Save is Permitted and Delete is Hidden.
				Dim isDirty = _cfg.DataBinder.IsDirty
				Dim isValid = True

				If Not Main_IsValid() Then
					isValid = False
				End If

				Static previousIsDirty As Boolean
				If previousIsDirty <> isDirty Then
					previousIsDirty = isDirty
				End If

				If isDirty AndAlso isValid <> False Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Permitted
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
				End If

				' Unsaved edits switch the button's caption to Cancel; otherwise its default
				' caption is restored.
				If isDirty Then .MainCancelButton.Caption = "&Cancel" Else .MainCancelButton.ResetCaption()

				.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Permitted

				' Delete is offered only for a record that already has an ID, so it stays hidden
				' while adding a new sale.
				If .TaxPFICSaleID.HasValue Then .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Permitted Else .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
			End With
		End Sub

		Public Function Main_IsValid() As Boolean
			With _cfg.Fields
				' Required fields: PFIC, sale date, units, sale value and the sold-in-full answer.
				' Purchase value is required only when MarkToMarket_IsNo is set; with that flag
				' False, an empty purchase value still passes.
				If .TaxPFICID Is Nothing Then Return False
				If .MarkToMarket_IsNo AndAlso .PurchaseValueTextBox.Value Is Nothing Then Return False
				If .SaleDateDatePicker.Value Is Nothing OrElse .SaleNoOfUnitsTextBox.Value Is Nothing OrElse .SaleValueTextBox.Value Is Nothing OrElse .SoldInFullYNAnswerIDComboBox.SelectedValue Is Nothing Then Return False

				Return True
			End With
		End Function

#End Region

		Protected Function GetState() As State
			With _cfg.Fields
				' Arguments: new record, existing record, then the two PFIC flags, each checked
				' with ExactMatch against True.
				Return New State(.TaxPFICSaleID Is Nothing, .TaxPFICSaleID IsNot Nothing, GeneralHelpers.ExactMatch(.MarkToMarket_IsNotNo, True), GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))
			End With
		End Function

		Public Sub RefreshState()
			Try
				With _cfg.Fields
					_currentState = GetState()

					' Permissions are reset before any lock is set and applied only after all are
					' set, so a lock from a previous state cannot linger.
					.MainSaveButton.ControlPermissions.ResetState()
					.MainDeleteButton.ControlPermissions.ResetState()
					.PurchaseValueTextBox.ControlPermissions.ResetState()
					.SaleDateDatePicker.ControlPermissions.ResetState()
					.SaleNoOfUnitsTextBox.ControlPermissions.ResetState()
					.SaleValueTextBox.ControlPermissions.ResetState()
					.SoldInFullYNAnswerIDComboBox.ControlPermissions.ResetState()

					If _currentState.MarkToMarket_IsNotNo Then .PurchaseValueTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.NotPermitted
					' A final tax return status locks every input. A PFIC whose
					' MarkToMarket_IsNotNo is set locks only the purchase value.
					If _currentState.TaxReturnStatusID_IsFinal Then .PurchaseValueTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.NotPermitted
					If _currentState.TaxReturnStatusID_IsFinal Then .SaleDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.NotPermitted
					If _currentState.TaxReturnStatusID_IsFinal Then .SaleNoOfUnitsTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.NotPermitted
					If _currentState.TaxReturnStatusID_IsFinal Then .SaleValueTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.NotPermitted
					If _currentState.TaxReturnStatusID_IsFinal Then .SoldInFullYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.NotPermitted
					' In a single-line If, the statement after the colon also belongs to the Then
					' clause, so Delete is locked only when the status is final.
					If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.NotPermitted : .MainDeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.NotPermitted

					.PurchaseValueTextBox.ControlPermissions.ApplyPermissionType()
					.SaleDateDatePicker.ControlPermissions.ApplyPermissionType()
					.SaleNoOfUnitsTextBox.ControlPermissions.ApplyPermissionType()
					.SaleValueTextBox.ControlPermissions.ApplyPermissionType()
					.SoldInFullYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
					.MainDeleteButton.ControlPermissions.ApplyPermissionType()
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			Dim isClosingOnSave = True
			With _cfg.Fields
				' Both the Save permission and Main_PreSave must pass before Main_Save runs; a
				' False from either leaves the screen untouched.
				If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Permitted AndAlso _cfg.DataBinder.Main_PreSave() Then
					Dim isSaveSuccessful = _cfg.DataBinder.Main_Save()

					If isSaveSuccessful And isClosingOnSave Then
						' Close-on-save returns OK to the caller. Otherwise, unless reset-on-save
						' is set, the screen reloads the record just saved by passing its ID
						' through the spawn parameters.
						If _cfg.IsCloseOnSave Then
							_cfg.DialogForm.DialogResult = DialogResult.OK
						ElseIf Not _cfg.IsResetOnSave Then
							_cfg.IsInitialised = False
							_cfg.SpawnParameters.TaxPFICSaleID = .TaxPFICSaleID
							_cfg.Refresh()
						End If
					End If

					' Reset-on-save reinitialises without passing the saved ID. If close-on-save
					' is also set, this runs after the OK result has been set.
					If isSaveSuccessful And isClosingOnSave AndAlso _cfg.IsResetOnSave Then
						_cfg.IsInitialised = False
						_cfg.Refresh()
					End If
				End If
			End With
		End Sub

		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				_cfg.DialogForm.DialogResult = DialogResult.Cancel
				_cfg.DialogForm.Close()
			End With
		End Sub

		Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				' Any answer other than Yes stops here, and a False from Delete leaves the dialog
				' open without setting a result.
				If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) <> DialogResult.Yes Then Exit Sub
				If Not _cfg.DataBinder.Delete() Then Exit Sub
				_cfg.DialogForm.DialogResult = DialogResult.OK
			End With
		End Sub
	End Class
End Namespace
