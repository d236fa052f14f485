Imports TELRAREL.Common
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Screens
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Screens
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_PFIC.Editor
	''' <summary>
	''' Event handlers and state rules for the PFIC answers screen; handler failures route through
	''' SetAbortAndClose.
	''' </summary>
	Public Class BusinessLogic

		#Region "Constructor and initialisation"

		#Region "Private variables"

		Private ReadOnly _cfg As Configuration
		Private _currentState As State

		#End Region

		''' <summary>
		''' Last state built by RefreshState; Nothing until RefreshState first runs.
		''' </summary>
		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		#End Region

		#Region "Link methods from one control to another on Main screen"

		Public Sub MAIN_ADDTAXPFICBUTTON_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				Dim autoParams = New TELRAREL.Main.Screens.TaxPFIC.Editor.SpawnParameters With {
					.TaxReturnID = _cfg.Fields.TaxReturnID
				}
				Dim result = App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxPFIC.Editor.Configuration), autoParams)
				' Refresh only when the screen has no unsaved edits, so reloading never discards
				' them; a cancelled dialog still refreshes when it reports a row-version
				' validation.
				If Not _cfg.DataBinder.IsDirty Then
					If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
						_cfg.Refresh()
					End If
				End If
			End With
		End Sub

		#End Region

		#Region "Keyboard shortcuts"

		Public Sub KeyDown(e As KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F7 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
					ElseIf e.KeyCode = Keys.F8 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
					ElseIf e.KeyCode = Keys.F12 Then
						_cfg.Fields.MainSaveButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.S Then
						' Alt+S and Alt+C act only when the button is ReadWrite, and select it
						' first as a click would.
						If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
							.Fields.MainSaveButton.Select()
							.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If
					ElseIf e.KeyCode = Keys.F11 Then
						_cfg.Fields.MainCancelButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.C Then
						If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
							.Fields.MainCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
					End If
				End With
			Catch ex As ScreenDataException
				' ScreenDataException carries a user-facing message; any exception ends with the
				' screen reported critically in Finally once abort is set.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		#End Region

		#Region "Main_Refresh and RefreshState methods"

		#Region "Refresh grids - MainTab"

		Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
			With _cfg.Fields
				If Not .Grid.IsInitialised Then .Grid.Initialise()

				_cfg.BusinessLogic.RefreshState_Grid()
				' The grid reloads on first load, when the grid is dirty, or when its data is
				' invalid; the state rules run first so hiding is decided before the data binds.
				If Not (_cfg.IsInitialised) OrElse .Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
					_cfg.DataBinder.Refresh_Grid()
					.Grid.ControlPermissions.DependencyPermissionType = PermissionType.ReadWrite
				End If
			End With
		End Sub

		Public Sub RefreshState_Grid()
			Try
				With _cfg.Fields
					Dim state = GetState()

					.Grid.ControlPermissions.ResetState()
					' The grid is hidden only when HasTaxPFIC is exactly False; Nothing leaves it
					' visible.
					If state.HasNoTaxPFIC Then .Grid.ControlPermissions.StatePermissionType = PermissionType.Hidden
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		#Region "Sub tab and Grid Buttons"

		#Region "Main_Refresh and RefreshState methods"

		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
			With _cfg.Fields
				Select Case buttonName
					Case "GRID_EDITTAXPFICBUTTON"
						' Rows without a TaxPFICID cannot be edited; the value is cast to Integer?
						' for the dialog.
						If row.Value(Fields.Grid_Columns.TaxPFICID) IsNot Nothing Then
							Dim autoParams = New TELRAREL.Main.Screens.TaxPFIC.Editor.SpawnParameters With {
								.TaxPFICID = DirectCast(row.Value(Fields.Grid_Columns.TaxPFICID), Integer?)
							}
							Dim result = App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxPFIC.Editor.Configuration), autoParams)
							If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
								If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_Grid() Else _cfg.Refresh()
							End If
						End If
				End Select
			End With
		End Sub

		Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
			With _cfg.Fields
				' A double-click opens the edit dialog only when the Edit button is ReadWrite, or
				' ReadOnly without being a data action or modal-locked.
				If Fields.Grid_Columns.EditTaxPFICButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite OrElse
				   (Fields.Grid_Columns.EditTaxPFICButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.EditTaxPFICButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditTaxPFICButton.ControlPermissions.IsModal) Then
					Grid_ButtonClick(sender, "GRID_EDITTAXPFICBUTTON", row)
				End If
			End With
		End Sub

		#End Region

		#End Region
		#End Region
		#End Region

		#Region "Control changed events (Additional changes we need that are stated in VALIDATION SPEC and INTELLISENSE)"

		Public Sub PFICCriteriaYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					' Together these two lines clear the Statement answer on every change to
					' Criteria, so a Statement answer never survives a change to the Criteria
					' answer it depends on.
					If Not .PFICCriteriaYNAnswerIDComboBox.SelectedValue.HasValue Then .PFICStatementYNAnswerIDComboBox.SelectedValue = Nothing
					If .PFICCriteriaYNAnswerIDComboBox.SelectedValue.HasValue Then .PFICStatementYNAnswerIDComboBox.SelectedValue = Nothing

					' Mark dirty before refreshing permissions, because
					' Main_RefreshControlPermissions reads IsDirty to show Save and recaption
					' Cancel.
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Control)
					RefreshState()
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub PFICStatementYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Control)
					RefreshState()
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub PFICYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
				' Likewise, any change to the PFIC answer clears the Criteria answer below it,
				' which in turn clears the Statement answer through its own handler.
				If Not .PFICYNAnswerIDComboBox.SelectedValue.HasValue Then .PFICCriteriaYNAnswerIDComboBox.SelectedValue = Nothing
				If .PFICYNAnswerIDComboBox.SelectedValue.HasValue Then .PFICCriteriaYNAnswerIDComboBox.SelectedValue = Nothing

				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(UserInteractionType.Control)
				RefreshState()
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		#End Region

		#Region "Control Permissions per control interaction - User, Modal, Security, state, etc"

		Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
			' Static keeps the dirty flag seen on the previous call, once per screen instance, so
			' the block below runs only when IsDirty flips; it starts False, so a first call on a
			' clean screen skips it.
			Static Main_RefreshControlPermissions_IsDirty As Boolean
			Dim controlPermissionType As PermissionType
			Dim gridPermissionType As PermissionType

			With _cfg.Fields
				Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
				Dim Control_IsDirty As Boolean = True

			'Set save button permissions for IsDirty - always master permissions
				If isDirty <> Main_RefreshControlPermissions_IsDirty Then
					Main_RefreshControlPermissions_IsDirty = isDirty
					'Always allow a change to IsDirty
					If isDirty Then
						' While unsaved edits exist, the combos go read-only for modal
						' interactions, the Add button is hidden and the grid Edit button goes
						' read-only, so no holding dialog opens over unsaved answers.
						controlPermissionType = PermissionType.ReadOnly
						gridPermissionType = PermissionType.Hidden
					Else
						controlPermissionType = PermissionType.ReadWrite
						gridPermissionType = PermissionType.ReadWrite
					End If

					'Always allow a change to IsDirty on group repeater control
					If userInteractionType = UserInteractionType.Modal Then
						.PFICCriteriaYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = controlPermissionType
						.PFICStatementYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = controlPermissionType
						.PFICYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = controlPermissionType
					ElseIf userInteractionType = UserInteractionType.Control Then
						'Do nothing
					ElseIf userInteractionType = UserInteractionType.ModalControl Then
						.PFICCriteriaYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = controlPermissionType
						.PFICStatementYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = controlPermissionType
						.PFICYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = controlPermissionType
					End If

					'set grid isdirty permission type to handle sub tab child button permission refreshing
					.Main_AddTaxPFICButton.ControlPermissions.ModalPermissionType = gridPermissionType
					Fields.Grid_Columns.EditTaxPFICButton.ControlPermissions.ModalPermissionType = controlPermissionType

				End If

				'To remove dependable success message - we must always set save button permissions
				If isDirty AndAlso Control_IsDirty <> False Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
				End If

				'Set cancel button permissions for IsDirty - always master permissions
				If Not isDirty Then
					.MainCancelButton.ResetCaption()
				Else
					.MainCancelButton.Caption = "&Cancel"
				End If
				.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite

				' Grid permissions are applied here and in RefreshState_Grid, never in
				' RefreshState.
				.Grid.ApplyPermissionType()

			End With
		End Sub

		#End Region

		#Region "Main_Refresh and RefreshState methods"

		#Region "Refresh state methods"

		''' <summary>
		''' The arguments are positional and must match the State constructor order. ExactMatch
		''' treats Nothing as no match, so a null HasTaxPFIC, VersionNo or final-status flag never
		''' triggers its rule; for example VersionNo 1 matches but Nothing does not.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields
				Return New State(
					Not(.TaxReturnID.HasValue),
					.TaxReturnID.HasValue,
					GeneralHelpers.ExactMatch(.HasTaxPFIC, False),
					GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
					True,
					Not(.PFICCriteriaYNAnswerIDComboBox.SelectedValue.HasValue) OrElse Not(GeneralHelpers.ExactMatch(.PFICCriteriaYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISNO), True)),
					Not(.PFICStatementYNAnswerIDComboBox.SelectedValue.HasValue) OrElse Not(GeneralHelpers.ExactMatch(.PFICStatementYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISNO), True)),
					Not(.PFICYNAnswerIDComboBox.SelectedValue.HasValue) OrElse Not(GeneralHelpers.ExactMatch(.PFICYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)),
					GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True),
					GeneralHelpers.ExactMatch(.VersionNo, 1)
				)
			End With
		End Function

		#End Region

		''' <summary>
		''' Each rule below only ever sets a restriction and never lifts one, so any matching rule
		''' wins and their order does not change the result. Because GetState passes True for
		''' IsTrue, the Criteria and Statement combos are always read-only here.
		''' </summary>
		Public Sub RefreshState()
			Try

				With _cfg.Fields
					_currentState = GetState()

					'Default all state permission types
					.MainSaveButton.ControlPermissions.ResetState()
					' Reset first so a restriction from earlier answers does not outlive the
					' answer that caused it.
					.PFICCriteriaYNAnswerIDComboBox.ControlPermissions.ResetState()
					.PFICStatementYNAnswerIDComboBox.ControlPermissions.ResetState()
					.PFICYNAnswerIDComboBox.ControlPermissions.ResetState()
					.Main_AddTaxPFICButton.ControlPermissions.ResetState()

					'Normal State rules
					'Apply youngest to oldest (Hidden/ReadOnly/ReadWrite applied at end by defauult)

					'The PFIC Critera (001) combo box is Non Editable if New tax return has invalid nationality
					If _currentState.IsNotValidNationality Then .PFICCriteriaYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

					'The PFIC Critera (001) combo box is always Non Editable
					If _currentState.IsTrue Then .PFICCriteriaYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

					'The PFIC Critera (001) combo box is Non Editable if the PFIC (401)  combo box is not "Yes", 
					If _currentState.PFICYNAnswerID_IsNotYes Then .PFICCriteriaYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

					'The PFIC Critera (001) combo box is Non Editable if status = "Final"
					If _currentState.TaxReturnStatusID_IsFinal Then .PFICCriteriaYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

					'The PFIC Critera (001) combo box is Non Editable if Version = "1" 
					If _currentState.VersionNoEquals1 Then .PFICCriteriaYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

					'The PFIC Statement (001S) combo box is Non Editable if New tax return has invalid nationality
					If _currentState.IsNotValidNationality Then .PFICStatementYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

					'The PFIC Statement (001S) combo box is always Non Editable
					If _currentState.IsTrue Then .PFICStatementYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

					'The PFIC Statement (001S) combo box is not Editable If the PFIC Critera (001) is not = No
					If _currentState.PFICCriteriaYNAnswerID_IsNotNo Then .PFICStatementYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

					'The PFIC Statement (001S) combo box is Non Editable if status = "Final"
					If _currentState.TaxReturnStatusID_IsFinal Then .PFICStatementYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

					'The PFIC Statement (001S) combo box is Non Editable if Version = "1" 
					If _currentState.VersionNoEquals1 Then .PFICStatementYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

					'The PFIC (401) combo box is Non Editable if New tax return has invalid nationality
					If _currentState.IsNotValidNationality Then .PFICYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

					'The PFIC (401) combo box is Non Editable if status = "Final"
					If _currentState.TaxReturnStatusID_IsFinal Then .PFICYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

					'The SAVE button is Non Editable if New tax return has invalid nationality
					If _currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

					'The SAVE button is Non Editable if status = "Final"
					If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

					'The ADD Button is hidden if New tax return has invalid nationality
					If _currentState.IsNotValidNationality Then .Main_AddTaxPFICButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

					'The ADD Button is hidden if the PFIC Statement (001S) is not = No
					If _currentState.PFICStatementYNAnswerID_IsNotNo Then .Main_AddTaxPFICButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

					'The ADD Button is hidden if status = "Final"
					If _currentState.TaxReturnStatusID_IsFinal Then .Main_AddTaxPFICButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

					'Apply permission types
					.PFICCriteriaYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
					' Apply only after every rule has run, so each control is applied once with
					' its final restriction.
					.PFICStatementYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
					.PFICYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
					.Main_AddTaxPFICButton.ControlPermissions.ApplyPermissionType()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()

					'Does not get applied here: .Grid

			End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		#End Region

		#Region "ComboBox, Button and Screen OK/Cancel/Help methods"

		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			Dim goCloseOnSave As Boolean = True 'This toggle exists so we can turn off the close on save processing, incase we hit a post save error.

			With _cfg.Fields
				' This guard makes Alt+S and the button obey the same lock.
				If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.ReadWrite Then Exit Sub

				' A failed validation or custom pre-save stops before Main_Save; a custom-method
				' exception is logged and also stops the save.
				If _cfg.DataBinder.Main_PreSave Then 'Any validation failures will exit the save process
					Try
						_cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
						If _cfg.CustomMethodResult.Success Then
						Else
							If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
							Exit Sub
						End If
					Catch ex As Exception
						MainForm.LogCustomMethodException(ex)
						MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
						'*LogException called so no need to log a second time
						Exit Sub
					End Try

					'Save data
					Dim saveResult As Boolean = _cfg.DataBinder.Main_Save()

					'Sub forms follow this convention: Dim goCloseOnSave as boolean = true, can be set to false if post save rules fail.
					If saveResult And goCloseOnSave Then
						' Close with OK, or else reload: IsInitialised is cleared so the grid
						' refetches, and the spawn TaxReturnID is updated so the refresh loads the
						' saved return.
						If _cfg.IsCloseOnSave Then
							_cfg.DialogForm.DialogResult = DialogResult.OK
						Else
							If Not _cfg.IsResetOnSave Then
								'If we are staying open, then ReLoad the data.
								_cfg.IsInitialised = False
								_cfg.SpawnParameters.TaxReturnID = .TaxReturnID
								_cfg.Refresh()
							End If
						End If
					End If

					If saveResult And goCloseOnSave Then
						' Reset-on-save clears the data and stays open; it is skipped by the
						' reload branch above.
						If _cfg.IsResetOnSave Then
							'If we are resetting on save, then clear down the data.
							_cfg.IsInitialised = False
							_cfg.Refresh()
						End If
					End If
				End If
			End With
			'***End Of Main Save

		End Sub

		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				' The result is set before Close so the opener sees Cancel.
				_cfg.DialogForm.DialogResult = DialogResult.Cancel
				_cfg.DialogForm.Close()
			End With
		End Sub

		#End Region

	End Class
End Namespace
