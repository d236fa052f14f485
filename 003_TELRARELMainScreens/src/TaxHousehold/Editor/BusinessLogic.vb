' Drives the tax household editor dialog: keyboard shortcuts, field change handlers, validation,
' read-only rules and the save, cancel and delete buttons. Each edit handler marks the data binder
' dirty and recomputes the button permissions through Main_RefreshControlPermissions. Handlers
' whose field affects other fields also clear the dependent values and call RefreshState.
' RefreshState turns a State snapshot from GetState into read-only settings for each control.
' Exceptions in the handlers set the configuration's abort-and-close flag, and the Finally block
' raises a critical screen error whenever that flag is set.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base.VariantTypes
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TaxReturnSilo = TELRAREL.Common.DAL.Silos.TaxReturn_Simple
Imports TaxRelationshipSilo = TELRAREL.Common.DAL.Silos.TaxRelationship

Namespace TaxHousehold.Editor

	''' <summary>
	''' Holds no field data of its own; every read and write goes through _cfg.Fields and
	''' _cfg.DataBinder of the Configuration given to the constructor.
	''' </summary>
	Public Class BusinessLogic

#Region "Declarations"

		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Snapshot from the last RefreshState call; it is not recomputed when fields change, only
		''' when RefreshState runs again.
		''' </summary>
		Private _currentState As State

		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property
#End Region

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' F7 and F8 both call SelectNextControl from the active control and differ only in the
		''' Boolean passed. F12 and F11 only highlight the save and cancel buttons, while Alt+S and
		''' Alt+C actually run them.
		''' </summary>
		Public Sub KeyDown(ByVal e As KeyEventArgs)
			Try
				If e.KeyCode = Keys.F7 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
				ElseIf e.KeyCode = Keys.F8 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
				ElseIf e.KeyCode = Keys.F12 Then
					_cfg.Fields.MainSaveButton.Highlight()
				ElseIf e.Alt And e.KeyCode = Keys.S Then
					' The keyboard save is guarded by the same Enabled check as the button, so
					' Alt+S does nothing while save is hidden or read-only. Selecting the button
					' first moves focus off the current control, which in WinForms raises that
					' control's Validating and Validated events before the save runs.
					If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
						_cfg.Fields.MainSaveButton.Select()
						_cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If
				ElseIf e.KeyCode = Keys.F11 Then
					_cfg.Fields.MainCancelButton.Highlight()
				ElseIf e.Alt And e.KeyCode = Keys.C Then
					If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
						_cfg.Fields.MainCancelButton.Select()
						_cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
				End If
			Catch x As ScreenDataException
				_cfg.SetAbortAndClose(x, x.Message, x.ParameterText, x.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' The flag is checked even when this call threw nothing, so an abort flagged
				' earlier is also reported here.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
		''' <summary>
		''' Loads three flags from the tax return record, reading it once per flag, and resets them
		''' to False, False and Nothing when no tax return is set. These values feed GetState, but
		''' this handler does not itself call RefreshState.
		''' </summary>
		Public Sub TaxReturnID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim _f As Fields = _cfg.Fields

				If _f.TaxReturnID IsNot Nothing Then
					_f.InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(_f.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturnSilo.Fields.INCLSPOUSE_ISNO, True)
				Else
					_f.InclSpouse_IsNo = False
				End If
				If _f.TaxReturnID IsNot Nothing Then
					_f.TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(_f.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturnSilo.Fields.TAXRETURNSTATUSID_ISFINAL, True)
				Else
					_f.TaxReturnStatusID_IsFinal = False
				End If
				If _f.TaxReturnID IsNot Nothing Then
					_f.VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(_f.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(TaxReturnSilo.Fields.VERSIONNO, True)
				Else
					_f.VersionNo = Nothing
				End If
			Catch x As ScreenDataException
				_cfg.SetAbortAndClose(x, x.Message, x.ParameterText, x.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub EndDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim _f As Fields = _cfg.Fields

				' The end date is not an input to GetState, so only the dirty flag and button
				' permissions are refreshed here, not the read-only rules.
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing, Nothing)
			Catch x As ScreenDataException
				_cfg.SetAbortAndClose(x, x.Message, x.ParameterText, x.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub FirstNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim _f As Fields = _cfg.Fields

				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing, Nothing)
			Catch x As ScreenDataException
				_cfg.SetAbortAndClose(x, x.Message, x.ParameterText, x.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
		''' <summary>
		''' Any change to the day count clears both dates, because both branches of each null test
		''' assign Nothing. Example: typing 365 clears them, and RefreshState then makes both
		''' pickers read-only because 365 &gt; 364; typing 100 also clears them but leaves them
		''' editable.
		''' </summary>
		Public Sub HouseholdDaysTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim _f As Fields = _cfg.Fields

				If _f.HouseholdDaysTextBox.Value Is Nothing Then
					_f.EndDateDatePicker.Value = Nothing
				End If
				If _f.HouseholdDaysTextBox.Value IsNot Nothing Then
					_f.EndDateDatePicker.Value = Nothing
				End If
				If _f.HouseholdDaysTextBox.Value Is Nothing Then
					_f.StartDateDatePicker.Value = Nothing
				End If
				If _f.HouseholdDaysTextBox.Value IsNot Nothing Then
					_f.StartDateDatePicker.Value = Nothing
				End If
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing, Nothing)
				' RefreshState runs after the dates are cleared so the read-only rules see the new
				' day count.
				RefreshState()
			Catch x As ScreenDataException
				_cfg.SetAbortAndClose(x, x.Message, x.ParameterText, x.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
		Public Sub LastNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim _f As Fields = _cfg.Fields

				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing, Nothing)
			Catch x As ScreenDataException
				_cfg.SetAbortAndClose(x, x.Message, x.ParameterText, x.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
		Public Sub OtherRelationshipTextTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim _f As Fields = _cfg.Fields

				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing, Nothing)
			Catch x As ScreenDataException
				_cfg.SetAbortAndClose(x, x.Message, x.ParameterText, x.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
		Public Sub StartDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim _f As Fields = _cfg.Fields

				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing, Nothing)
			Catch x As ScreenDataException
				_cfg.SetAbortAndClose(x, x.Message, x.ParameterText, x.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
		''' <summary>
		''' Any change of relationship clears the free-text relationship. RefreshState then makes
		''' that text box read-only unless the newly selected row's ISOTHER column is True.
		''' </summary>
		Public Sub TaxRelationshipIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim _f As Fields = _cfg.Fields

				If _f.TaxRelationshipIDComboBox.SelectedValue Is Nothing Then
					_f.OtherRelationshipTextTextBox.Value = Nothing
				End If
				If _f.TaxRelationshipIDComboBox.SelectedValue IsNot Nothing Then
					_f.OtherRelationshipTextTextBox.Value = Nothing
				End If
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing, Nothing)
				RefreshState()
			Catch x As ScreenDataException
				_cfg.SetAbortAndClose(x, x.Message, x.ParameterText, x.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
		Public Sub TSJTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim _f As Fields = _cfg.Fields

				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing, Nothing)
			Catch x As ScreenDataException
				_cfg.SetAbortAndClose(x, x.Message, x.ParameterText, x.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
		Public Sub HouseholdDaysTextBox_Validated(sender As Object, e As EventArgs)
			Try
				Dim _f As Fields = _cfg.Fields

				' Resets the text box's previous-text tracking once the user leaves the field
				' after changing it.
				If _f.HouseholdDaysTextBox.HasTextChanged Then
					_f.HouseholdDaysTextBox.ResetPrevText()
				End If
			Catch x As ScreenDataException
				_cfg.SetAbortAndClose(x, x.Message, x.ParameterText, x.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Neither parameter is read; the result depends only on the dirty flag, Main_IsValid and
		''' TaxHouseholdID. It sets ModalPermissionType, whereas RefreshState sets
		''' StatePermissionType on the same buttons.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(
  ByVal userInteractionType As UserInteractionType,
  Optional ByVal gridName As String = Nothing)
			Dim _f As Fields = _cfg.Fields
			Static wasDirty As Boolean
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty, isValid As Boolean = True

			If Not Main_IsValid() Then
				isValid = False
			End If

			' wasDirty keeps its value between calls; the branch only records the new dirty
			' status.
			If wasDirty <> isDirty Then
				wasDirty = isDirty
				' Placeholder for code to be executed only when the 
				' dirty status of the screen has changed.
			End If

			' Example: a dirty screen with an empty last name gets a hidden save button, and a
			' clean screen never shows it.
			If isDirty AndAlso isValid Then
				_f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				_f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
			End If

			' A clean screen keeps the button's default caption; once anything is dirty it reads
			' "&Cancel", with C as the access key.
			If Not isDirty Then
				_f.MainCancelButton.ResetCaption()
			Else
				_f.MainCancelButton.Caption = "&Cancel"
			End If

			_f.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

			' Delete is offered only for a household that already has an ID, so new unsaved
			' records cannot be deleted.
			If _f.TaxHouseholdID IsNot Nothing Then
				_f.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				_f.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
			End If
		End Sub

		''' <summary>
		''' Checks only that the six required values are present, in this order, and returns at the
		''' first missing one; it does not check ranges, so a day count of 0 or 400 passes.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			Dim _f As Fields = _cfg.Fields

			If Not (_f.TaxReturnID IsNot Nothing) Then
				Return False
			End If

			If Not (_f.FirstNameTextBox.Value IsNot Nothing) Then
				Return False
			End If

			If Not (_f.HouseholdDaysTextBox.Value IsNot Nothing) Then
				Return False
			End If

			If Not (_f.LastNameTextBox.Value IsNot Nothing) Then
				Return False
			End If

			If Not (_f.TaxRelationshipIDComboBox.SelectedValue IsNot Nothing) Then
				Return False
			End If

			If Not (_f.TSJTypeIDComboBox.SelectedValue IsNot Nothing) Then
				Return False
			End If

			Return True
		End Function

#Region "State"

		Protected Function GetState() As State
			Dim _f As Fields = _cfg.Fields
			' State is built from positional arguments, so this order must match its constructor.
			' Example: a day count of 400 makes the fourth argument True, and so does an empty box
			' or 0. The relationship flag is True when nothing is selected or the selected row's
			' ISOTHER column is not True.
			Dim _s As New State(_f.TaxHouseholdID Is Nothing, _f.TaxHouseholdID IsNot Nothing, GeneralHelpers.ExactMatch(_f.HasProformaData, True), _f.HouseholdDaysTextBox.Value Is Nothing OrElse GeneralHelpers.ExactMatch(CType(_f.HouseholdDaysTextBox.Value, Integer?), 0) OrElse GeneralHelpers.GreaterThan(CType(_f.HouseholdDaysTextBox.Value, Integer?), 364), GeneralHelpers.ExactMatch(_f.InclSpouse_IsNo, True), _f.TaxRelationshipIDComboBox.SelectedValue Is Nothing OrElse Not GeneralHelpers.ExactMatch(_f.TaxRelationshipIDComboBox.SelectedDataRow.Field(Of Boolean)(TaxRelationshipSilo.Fields.ISOTHER), True), GeneralHelpers.ExactMatch(_f.TaxReturnStatusID_IsFinal, True), GeneralHelpers.ExactMatch(_f.VersionNo, 1))

			Return _s
		End Function

		Public Sub RefreshState()
			Try

				Dim _f As Fields = _cfg.Fields

				_currentState = GetState()

				' All state permissions are reset first so that each pass starts only from the
				' rules below and not from an earlier snapshot.
				_f.MainSaveButton.ControlPermissions.ResetState()
				_f.MainDeleteButton.ControlPermissions.ResetState()
				_f.EndDateDatePicker.ControlPermissions.ResetState()
				_f.FirstNameTextBox.ControlPermissions.ResetState()
				_f.HouseholdDaysTextBox.ControlPermissions.ResetState()
				_f.LastNameTextBox.ControlPermissions.ResetState()
				_f.OtherRelationshipTextTextBox.ControlPermissions.ResetState()
				_f.StartDateDatePicker.ControlPermissions.ResetState()
				_f.TaxRelationshipIDComboBox.ControlPermissions.ResetState()
				_f.TSJTypeIDComboBox.ControlPermissions.ResetState()

				' Each rule only ever sets Read_Only and never restores an editable state, so
				' several conditions on one control act as an OR and their order does not matter.
				If _currentState.HouseholdDaysNot0OrGreaterThan364 Then
					_f.EndDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				If _currentState.TaxReturnStatusID_IsFinal Then
					_f.EndDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				If _currentState.HasProformaData Then
					_f.FirstNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				If _currentState.TaxReturnStatusID_IsFinal Then
					_f.FirstNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				If _currentState.TaxReturnStatusID_IsFinal Then
					_f.HouseholdDaysTextBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				If _currentState.HasProformaData Then
					_f.LastNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				If _currentState.TaxReturnStatusID_IsFinal Then
					_f.LastNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				If _currentState.HasProformaData Then
					_f.OtherRelationshipTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				If _currentState.TaxRelationshipID_IsNotOther Then
					_f.OtherRelationshipTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				If _currentState.TaxReturnStatusID_IsFinal Then
					_f.OtherRelationshipTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				If _currentState.HouseholdDaysNot0OrGreaterThan364 Then
					_f.StartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				If _currentState.TaxReturnStatusID_IsFinal Then
					_f.StartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				If _currentState.HasProformaData Then
					_f.TaxRelationshipIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				If _currentState.TaxReturnStatusID_IsFinal Then
					_f.TaxRelationshipIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				If _currentState.HasProformaData Then
					_f.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				' The TSJ type is locked when the return excludes a spouse, has proforma data, is
				' final, or is version 1.
				If _currentState.InclSpouse_IsNo Then
					_f.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				If _currentState.TaxReturnStatusID_IsFinal Then
					_f.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				If _currentState.VersionNoEquals1 Then
					_f.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				' A final tax return also locks the save and delete buttons, on top of the modal
				' permissions set by Main_RefreshControlPermissions.
				If _currentState.TaxReturnStatusID_IsFinal Then
					_f.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Read_Only
					_f.MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.Read_Only
				End If

				' Permissions take effect only when applied, so this runs after every rule has
				' been set.
				_f.EndDateDatePicker.ControlPermissions.ApplyPermissionType()
				_f.FirstNameTextBox.ControlPermissions.ApplyPermissionType()
				_f.HouseholdDaysTextBox.ControlPermissions.ApplyPermissionType()
				_f.LastNameTextBox.ControlPermissions.ApplyPermissionType()
				_f.OtherRelationshipTextTextBox.ControlPermissions.ApplyPermissionType()
				_f.StartDateDatePicker.ControlPermissions.ApplyPermissionType()
				_f.TaxRelationshipIDComboBox.ControlPermissions.ApplyPermissionType()
				_f.TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
				_f.MainSaveButton.ControlPermissions.ApplyPermissionType()
				_f.MainDeleteButton.ControlPermissions.ApplyPermissionType()
			Catch x As ScreenDataException
				_cfg.SetAbortAndClose(x, x.Message, x.ParameterText, x.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#End Region


		''' <summary>
		''' Save runs only when the button is enabled and pre-save succeeds; because of AndAlso,
		''' Main_PreSave is never called while save is disabled.
		''' </summary>
		Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			Dim preSaveSuccess As Boolean = True
			Dim _f As Fields = _cfg.Fields

			If _f.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave() Then
				Dim saveSuccess As Boolean = _cfg.DataBinder.Main_Save()
				If saveSuccess And preSaveSuccess Then
					' Close-on-save ends the dialog with OK and skips both reload paths below.
					If _cfg.IsCloseOnSave Then
						_cfg.DialogForm.DialogResult = DialogResult.OK
					ElseIf _cfg.IsResetOnSave = False Then
						_cfg.IsInitialised = False
						_cfg.SpawnParameters.TaxHouseholdID = _f.TaxHouseholdID
						_cfg.Refresh()
					End If
				End If
				' Reset-on-save reinitialises the screen without carrying the saved household ID
				' forward.
				If saveSuccess And preSaveSuccess AndAlso _cfg.IsResetOnSave Then
					_cfg.IsInitialised = False
					_cfg.Refresh()
				End If
			End If
		End Sub

		''' <summary>
		''' Closes with Cancel straight away and does not check the dirty flag, so unsaved edits are
		''' discarded without a prompt.
		''' </summary>
		Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			Dim _f As Fields = _cfg.Fields
			_cfg.DialogForm.DialogResult = DialogResult.Cancel
			_cfg.DialogForm.Close()
		End Sub
		Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			Dim _f As Fields = _cfg.Fields
			' The False argument is passed with the Yes/No prompt, and the delete runs only when
			' the user answers Yes.
			If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
				' DialogResult is set to OK only when the delete reports success; in WinForms,
				' setting it closes a form shown with ShowDialog.
				If _cfg.DataBinder.Delete Then _cfg.DialogForm.DialogResult = DialogResult.OK
			End If
		End Sub
	End Class

End Namespace
