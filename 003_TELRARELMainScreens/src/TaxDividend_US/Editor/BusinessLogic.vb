' Drives an editor screen for one dividend entry belonging to a tax return, coordinating input
' handlers, button permissions and save, cancel and delete through the shared Configuration. When
' the tax return ID changes, three flags are reloaded from TaxReturn_Simple. GetState later
' snapshots those flags into a State, and RefreshState uses it to make inputs read-only. Edits to
' any input mark the DataBinder dirty and recompute Save, Cancel and Delete permissions via
' Main_RefreshControlPermissions and Main_IsValid. The keyboard, data-change and RefreshState
' handlers route exceptions into SetAbortAndClose and then report through
' MainForm.ScreenCriticalError whenever the abort flag is set.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports TELRAREL.Common.ApiProvider.Framework
Imports TELRAREL.Common.ApiProvider.Silos
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.ReportParam.Framework
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Constants

Namespace TaxDividend_US.Editor

	Public Class BusinessLogic
		''' <summary>
		''' Shared screen configuration that supplies Fields, DataBinder, DialogForm, spawn
		''' parameters and the abort flag; it is set once in the constructor.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Snapshot produced by GetState; it stays Nothing until RefreshState has run once.
		''' </summary>
		Private _currentState As State

		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

#Region "Manual events"

		''' <summary>
		''' F7 and F8 call SelectNextControl with False and True respectively. F12 and F11 only
		''' highlight Save and Cancel, while Alt+S and Alt+C actually invoke them.
		''' </summary>
		Public Sub KeyDown(ByVal e As KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F7 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
					ElseIf e.KeyCode = Keys.F8 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

					ElseIf e.KeyCode = Keys.F12 Then
						_cfg.Fields.MainSaveButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.S Then
						' The Enabled check makes the shortcut obey the same permission as the
						' button, so a disabled or read-only Save cannot be triggered from the
						' keyboard.
						If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							.Fields.MainSaveButton.Select()
							' Nothing is passed for sender and args because the click handler
							' never reads them; it also rechecks the Save permission itself.
							.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If

					ElseIf e.KeyCode = Keys.F11 Then
						_cfg.Fields.MainCancelButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.C Then
						If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							.Fields.MainCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

					End If
				End With
			Catch scrnException As ScreenDataException
				' ScreenDataException carries parameter and user-facing texts that are forwarded
				' separately; any other exception goes to the single-argument overload.
				_cfg.SetAbortAndClose(scrnException, scrnException.Message, scrnException.ParameterText, scrnException.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Runs on every exit path, but only reports when a catch here or an earlier
				' failure has set the abort flag.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#Region "ComboBox"

#End Region

#End Region

#Region "Data events"

		Public Sub TaxReturnID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields
					If .TaxReturnID.HasValue Then
						' Each flag is fetched by its own Get call on the same ID, so a single
						' change of tax return makes three lookups.
						.InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean) _
							(TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
					Else
						' Without a tax return, both flags fall back to False and VersionNo to
						' Nothing, so RefreshState applies none of the locks tied to them.
						.InclSpouse_IsNo = False
					End If
					If .TaxReturnID.HasValue Then
						.TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean) _
							(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
					Else
						.TaxReturnStatusID_IsFinal = False
					End If
					If .TaxReturnID.HasValue Then
						.VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Integer?) _
							(TaxReturn_Simple.Fields.VERSIONNO, True)
					Else
						.VersionNo = Nothing
					End If

				End With
			Catch scrnException As ScreenDataException
				_cfg.SetAbortAndClose(scrnException, scrnException.Message, scrnException.ParameterText, scrnException.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' This handler and the three below share one body: any edit marks the form dirty and
		''' recomputes permissions, so Save is enabled as soon as the form is dirty and valid.
		''' </summary>
		Public Sub DividendAmtTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.PerformAction)
				End With
			Catch scrnException As ScreenDataException
				_cfg.SetAbortAndClose(scrnException, scrnException.Message, scrnException.ParameterText, scrnException.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub PayerNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.PerformAction)
				End With
			Catch scrnException As ScreenDataException
				_cfg.SetAbortAndClose(scrnException, scrnException.Message, scrnException.ParameterText, scrnException.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub TaxAmtTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.PerformAction)
				End With
			Catch scrnException As ScreenDataException
				_cfg.SetAbortAndClose(scrnException, scrnException.Message, scrnException.ParameterText, scrnException.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub TSJTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.PerformAction)
				End With
			Catch scrnException As ScreenDataException
				_cfg.SetAbortAndClose(scrnException, scrnException.Message, scrnException.ParameterText, scrnException.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#End Region

#Region "Formatting events"

		''' <summary>
		''' Sets modal permissions only; RefreshState layers state permissions separately. Example:
		''' with the binder dirty and TaxReturnID, amount, payer and TSJ type all set, Save becomes
		''' Enabled, but clearing the payer name makes it Disabled.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
			Static Main_ScreenFormatting_PrevIsDirty As Boolean
			With _cfg.Fields
				Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
				Dim isValid As Boolean = True

				If Main_IsValid() = False Then
					isValid = False
				End If

				If isDirty <> Main_ScreenFormatting_PrevIsDirty Then
					Main_ScreenFormatting_PrevIsDirty = isDirty
				End If

				If isDirty = True AndAlso isValid <> False Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If


				If isDirty = False Then
					' Cancel shows its default caption while nothing has changed, and "&Cancel"
					' once there are edits; the ampersand gives the Alt+C mnemonic that KeyDown
					' also handles.
					.MainCancelButton.ResetCaption()
				Else
					.MainCancelButton.Caption = "&Cancel"
				End If
				' Cancel is always modally enabled, so the user can always leave the dialog.
				.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled


				' Delete needs an existing record, so a new entry without a TaxDividendID cannot
				' be deleted.
				If .TaxDividendID.HasValue Then
					.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If
			End With
		End Sub

		''' <summary>
		''' Required fields are TaxReturnID, dividend amount, payer name and TSJ type; the tax
		''' amount is not checked and may stay empty.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			With _cfg.Fields
				If Not .TaxReturnID.HasValue Then
					Return False

				ElseIf .DividendAmtTextBox.Value Is Nothing Then
					Return False

				ElseIf .PayerNameTextBox.Value Is Nothing Then
					Return False

				ElseIf Not .TSJTypeIDComboBox.SelectedValue.HasValue Then
					Return False

				Else
					Return True
				End If
			End With
		End Function


#End Region

#Region "State-management"

		Protected Function GetState() As State
			With _cfg.Fields
				' The first two arguments are complementary (new versus existing record, based on
				' TaxDividendID). The nullable flags go through ExactMatch against True, and
				' VersionNo against 1.
				Return New State(Not .TaxDividendID.HasValue, .TaxDividendID.HasValue, _
									   .HasProformaData.ExactMatch(True), _
									   .InclSpouse_IsNo.ExactMatch(True), _
									   .TaxReturnStatusID_IsFinal.ExactMatch(True), _
									   .VersionNo.ExactMatch(1))
			End With
		End Function

		Public Sub RefreshState()
			Try
				With _cfg.Fields
					_currentState = GetState()

					' Resetting first clears locks left by the previous state; MainCancelButton is
					' not included, so its state permission is never changed here.
					.MainSaveButton.ControlPermissions.ResetState()
					.MainDeleteButton.ControlPermissions.ResetState()
					.DividendAmtTextBox.ControlPermissions.ResetState()
					.PayerNameTextBox.ControlPermissions.ResetState()
					.TaxAmtTextBox.ControlPermissions.ResetState()
					.TSJTypeIDComboBox.ControlPermissions.ResetState()

					' Each rule can only set ReadOnly, so their order does not matter and any one
					' match locks the control. Example: a final tax return locks all four inputs
					' plus Save and Delete, while HasProformaData alone locks only the payer name
					' and TSJ type.
					If _currentState.TaxReturnStatusID_IsFinal Then .DividendAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.HasProformaData Then .PayerNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.TaxReturnStatusID_IsFinal Then .PayerNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.TaxReturnStatusID_IsFinal Then .TaxAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.HasProformaData Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.InclSpouse_IsNo Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.TaxReturnStatusID_IsFinal Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					If _currentState.VersionNoEquals1 Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

					If _currentState.TaxReturnStatusID_IsFinal Then
						.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
						.MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					' Permissions are applied once, after every rule has run, so the combined
					' result takes effect together.
					.DividendAmtTextBox.ControlPermissions.ApplyPermissionType()
					.PayerNameTextBox.ControlPermissions.ApplyPermissionType()
					.TaxAmtTextBox.ControlPermissions.ApplyPermissionType()
					.TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()

					.MainSaveButton.ControlPermissions.ApplyPermissionType()
					.MainDeleteButton.ControlPermissions.ApplyPermissionType()
				End With
			Catch scrnException As ScreenDataException
				_cfg.SetAbortAndClose(scrnException, scrnException.Message, scrnException.ParameterText, scrnException.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#End Region

#Region "Command-buttons"

		Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			Dim success As Boolean = True
			With _cfg.Fields
				' Saving needs both an Enabled Save permission and a passing Main_PreSave. If
				' PreSave fails, Main_Save is never called.
				If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _
				   _cfg.DataBinder.Main_PreSave() Then

					Dim hasSaved As Boolean = _cfg.DataBinder.Main_Save()
					If hasSaved And success Then
						' Close-on-save ends the dialog with OK. Otherwise, unless reset-on-save
						' is set, the screen is reinitialised and reloaded for the record just
						' saved.
						If _cfg.IsCloseOnSave Then
							_cfg.DialogForm.DialogResult = DialogResult.OK
						Else
							If Not _cfg.IsResetOnSave Then
								_cfg.IsInitialised = False
								' The current TaxDividendID is copied into the spawn parameters
								' before Refresh, so the reload targets that record.
								_cfg.SpawnParameters.TaxDividendID = .TaxDividendID
								_cfg.Refresh()
							End If
						End If
					End If

					If hasSaved And success Then
						' Reset-on-save reinitialises without setting an ID. If close-on-save is
						' also set, both DialogResult and this Refresh happen.
						If _cfg.IsResetOnSave Then
							_cfg.IsInitialised = False
							_cfg.Refresh()
						End If
					End If
				End If
			End With
		End Sub

		Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			With _cfg.Fields
				' Closes with Cancel without checking the dirty flag, so unsaved edits are
				' discarded.
				_cfg.DialogForm.DialogResult = DialogResult.Cancel
				_cfg.DialogForm.Close()
			End With
		End Sub

		Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			With _cfg.Fields
				If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
					' DialogResult becomes OK only when the user confirms and the binder reports a
					' successful delete; otherwise the dialog stays as it is.
					If _cfg.DataBinder.Delete() = True Then
						_cfg.DialogForm.DialogResult = DialogResult.OK
					End If
				End If
			End With
		End Sub

#End Region

	End Class
End Namespace
