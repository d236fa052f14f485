' Supplies the editing rules for the advance child tax credit dialog: keyboard shortcuts, change
' handlers, validity checks and control permissions. It reads the controls through the shared
' Configuration's Fields and DataBinder. Each edit to the amount or date marks the binder dirty
' and has Main_RefreshControlPermissions recompute Save, Cancel and Delete. RefreshState builds a
' State from the current record and whether its tax return is final, and locks the amount, date,
' Save and Delete controls when the return is final. Most handlers pass any exception to
' SetAbortAndClose and then report a flagged abort through MainForm.ScreenCriticalError.
#Region "Imports"

Imports System.ComponentModel
Imports System.Windows.Forms

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Validation

#End Region

Namespace TaxAdvanceChildTaxCredit.Editor

	''' <summary>
	''' Configuration creates one instance per editor and passes itself in, and every member reads
	''' the controls through that configuration.
	''' </summary>
	Public Class BusinessLogic

#Region "Constructors"

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

#End Region

#Region "Private Fields"

		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Stays Nothing until RefreshState first runs, so CurrentState has no value before the
		''' first Refresh.
		''' </summary>
		Private _currentState As State

#End Region

#Region "Exposed Fields"

		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

#End Region

#Region "Event Procedures"

		''' <summary>
		''' F7 and F8 move focus; F12 and F11 only highlight Save or Cancel. Alt+S and Alt+C run the
		''' matching click handler, but only when that button's current permission is Edit, so a
		''' denied Save cannot be triggered from the keyboard.
		''' </summary>
		Public Sub KeyDown(ByVal e As KeyEventArgs)

			Try

				With _cfg
					If e.KeyCode = Keys.F7 Then
						' Passing False moves focus backwards through tab stops, wrapping at the
						' ends.
						_cfg.SelectNextControl(.Screen.ActiveControl, False)
					ElseIf e.KeyCode = Keys.F8 Then
						_cfg.SelectNextControl(.Screen.ActiveControl, True)
					ElseIf e.KeyCode = Keys.F12 Then
						_cfg.Fields.MainSaveButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.S Then
						If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
							_cfg.Fields.MainSaveButton.Select()
							_cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If
					ElseIf e.KeyCode = Keys.F11 Then
						_cfg.Fields.MainCancelButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.C Then
						If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
							_cfg.Fields.MainCancelButton.Select()
							_cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
					End If
				End With

			Catch scrEx As Common.Structures.ScreenDataException
				' A ScreenDataException passes its parameter text and user message to the abort,
				' while any other exception is passed on its own.
				_cfg.SetAbortAndClose(scrEx, , scrEx.ParameterText, scrEx.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				' The Finally block runs after success or a caught exception, and the critical
				' error is shown only when an abort flag is set.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		Public Sub TaxReturnID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

			Try

				With _cfg.Fields

					If .TaxReturnID.HasValue = True Then
						' Loads the selected tax return and reads its final-status flag. When the
						' ID is cleared the flag falls back to False. No permissions change here;
						' the lock takes effect on the next RefreshState.
						.TaxReturnStatusID_IsFinal = Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL)
					Else
						.TaxReturnStatusID_IsFinal = False
					End If
				End With

			Catch scrEx As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(scrEx, , scrEx.ParameterText, scrEx.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		Public Sub CreditAmtTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

			Try

				With _cfg.Fields

					' Marking the binder dirty is what lets Main_RefreshControlPermissions enable
					' Save once the required fields are filled.
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)

				End With

			Catch scrEx As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(scrEx, , scrEx.ParameterText, scrEx.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		''' <summary>
		''' Follows the same dirty-and-recompute path as the amount box, so a date change alone can
		''' enable Save.
		''' </summary>
		Public Sub CreditDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)

			Try

				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.None)

				End With

			Catch scrEx As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(scrEx, , scrEx.ParameterText, scrEx.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

#End Region

#Region "Exposed Methods"

		''' <summary>
		''' Save becomes Edit only when the screen is dirty and valid. Example: the amount was
		''' edited and the return, amount and date are all set, so Save is Edit; with the date
		''' cleared, Save is AccessDenied. Cancel is always Edit, and its caption changes to
		''' "&amp;Cancel" only while dirty. Delete is enabled only for a record that already has an
		''' ID.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

			Dim fields = _cfg.Fields
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
			Dim screenValid As Boolean = True
			If Not Main_IsValid() Then screenValid = False
			If isDirty <> _mainIsDirty Then _mainIsDirty = isDirty
			If isDirty AndAlso screenValid Then
				fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
			Else
				fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
			End If
			If isDirty = False Then
				fields.MainCancelButton.ResetCaption()
			Else
				fields.MainCancelButton.Caption = "&Cancel"
			End If
			fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
			If fields.TaxAdvanceChildTaxCreditID.HasValue Then
				fields.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
			Else
				fields.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
			End If

		End Sub

		''' <summary>
		''' All three checks must pass: a tax return ID, a non-Nothing amount and a date value. The
		''' first missing one returns False.
		''' </summary>
		Public Function Main_IsValid() As Boolean

			Dim fields = _cfg.Fields

			If fields.TaxReturnID.HasValue = False Then Return False
			If fields.CreditAmtTextBox.Value Is Nothing Then Return False
			If fields.CreditDateDatePicker.Value.HasValue = False Then Return False

			Return True

		End Function

		''' <summary>
		''' newRecord and existingRecord are always opposites, both taken from whether the record ID
		''' has a value. The final flag is compared against a nullable True.
		''' </summary>
		Protected Function GetState() As State

			Dim fields = _cfg.Fields
			Dim newRecord = (fields.TaxAdvanceChildTaxCreditID.HasValue = False)
			Dim existingRecord = (fields.TaxAdvanceChildTaxCreditID.HasValue = True)
			Dim TaxReturnStatusID_IsFinal = Common.Helpers.GeneralHelpers.ExactMatch(fields.TaxReturnStatusID_IsFinal, New Boolean?(True))

			Return New State(newRecord, existingRecord, TaxReturnStatusID_IsFinal)

		End Function

		Public Sub RefreshState()

			Try

				With _cfg.Fields
					' The state is captured before the permissions are reset, so the checks below
					' use this refresh's values.
					_currentState = GetState()

					' Set defaults
					.MainSaveButton.ControlPermissions.ResetState()
					' Every state permission is reset before the final-return checks, so that only
					' those checks set the locks on this pass.
					.MainDeleteButton.ControlPermissions.ResetState()
					.CreditAmtTextBox.ControlPermissions.ResetState()
					.CreditDateDatePicker.ControlPermissions.ResetState()

					If _currentState.TaxReturnStatusID_IsFinal Then
						.CreditAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.TaxReturnStatusID_IsFinal Then
						.CreditDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If
					If _currentState.TaxReturnStatusID_IsFinal Then
						' Disable submission when already done
						.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
						.MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					' Applying after all state permissions are set makes each control show its
					' combined permission once.
					.CreditAmtTextBox.ControlPermissions.ApplyPermissionType()
					.CreditDateDatePicker.ControlPermissions.ApplyPermissionType()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
					.MainDeleteButton.ControlPermissions.ApplyPermissionType()
				End With

			Catch scrEx As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(scrEx, , scrEx.ParameterText, scrEx.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

#End Region

#Region "Exposed Fields"

		''' <summary>
		''' Runs only when Save's current permission is Edit, and Main_Save runs only if
		''' Main_PreSave returns True. With the constructor defaults, a successful save sets
		''' DialogResult OK. If neither close nor reset is set, the screen reloads the saved record
		''' instead. If both are set, the reset branch below also runs.
		''' </summary>
		Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			Dim currentRecordHasID As Boolean = True

			With _cfg.Fields

				If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then

					If _cfg.DataBinder.Main_PreSave() Then
						Dim ok = _cfg.DataBinder.Main_Save()

						If ok And currentRecordHasID Then
							If _cfg.IsCloseOnSave Then
								_cfg.DialogForm.DialogResult = DialogResult.OK
							Else
								If Not _cfg.IsResetOnSave Then
									' Clearing IsInitialised forces Configuration.Refresh to call
									' RefreshControls whether or not the binder is dirty.
									_cfg.IsInitialised = False
									' Copies the ID now in the fields into the spawn parameters so
									' the refresh reloads that record.
									_cfg.SpawnParameters.TaxAdvanceChildTaxCreditID = .TaxAdvanceChildTaxCreditID
									_cfg.Refresh()
								End If
							End If
						End If
						If ok And currentRecordHasID AndAlso _cfg.IsResetOnSave Then
							_cfg.IsInitialised = False
							_cfg.Refresh()
						End If
					End If
				End If
			End With

		End Sub

		''' <summary>
		''' Closes with DialogResult Cancel right away, without checking for unsaved changes.
		''' </summary>
		Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

			With _cfg.Fields

				_cfg.DialogForm.DialogResult = DialogResult.Cancel
				_cfg.DialogForm.Close()

			End With

		End Sub

#End Region

#Region "Private Fields"

		''' <summary>
		''' Holds the last dirty value seen by Main_RefreshControlPermissions.
		''' </summary>
		Private _mainIsDirty As Boolean

#End Region

#Region "Event Procedures"

		''' <summary>
		''' The dialog closes with OK only after a Yes answer and a True result from
		''' DataBinder.Delete. A No answer or a failed delete leaves it open.
		''' </summary>
		Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)

			With _cfg.Fields
				Dim response As DialogResult = MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)

				If response = DialogResult.Yes Then
					If _cfg.DataBinder.Delete() Then
						_cfg.DialogForm.DialogResult = DialogResult.OK
					End If
				End If

			End With

		End Sub

#End Region

	End Class

End Namespace
