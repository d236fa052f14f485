' Handles the editor screen for one paid-alimony record. Keyboard shortcuts, value-change handlers
' and the Save, Cancel and Delete buttons are handled here. Every handler works through the shared
' Configuration, which holds the bound fields, the DataBinder, the dialog form and the abort
' flags. Value-change handlers mark the binder dirty and call Main_RefreshControlPermissions,
' which enables Save only when the data is both dirty and complete. RefreshState works separately:
' it builds a State snapshot from the looked-up tax return flags and makes controls read-only from
' it. TaxReturnID_TextChanged fills those flags, so RefreshState must run after it to see current
' values.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures


Namespace TaxAlimony_Paid.Editor


	''' <summary>
	''' Keeps no record data itself; every read and write goes through _cfg, and the only local
	''' state is the permission snapshot and the last dirty flag.
	''' </summary>
	Public Class BusinessLogic


#Region " Fields "

		''' <summary>
		''' Shared screen configuration giving access to Fields, DataBinder, DialogForm, spawn
		''' parameters and the abort-and-close machinery.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Snapshot built by the last RefreshState call; it stays Nothing until RefreshState has
		''' run once.
		''' </summary>
		Private _currentState As State

		''' <summary>
		''' Dirty value seen by the previous Main_RefreshControlPermissions call.
		''' </summary>
		Private _lastIsDirty As Boolean

#End Region


#Region " Constructors "

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

#End Region


#Region " Properties "

		''' <summary>
		''' Exposes the snapshot from the last RefreshState; it does not recompute, so it can lag
		''' behind field changes made since then.
		''' </summary>
		Friend ReadOnly Property CurrentState() As State
			Get
				Return _currentState
			End Get
		End Property

#End Region


#Region " Methods (Public) "

		''' <summary>
		''' Maps screen shortcuts. Errors are routed to the screen's abort-and-close path instead of
		''' propagating to the form.
		''' </summary>
		Public Sub KeyDown(ByVal e As KeyEventArgs)

			Try

				With _cfg
					' F7 and F8 move focus from the active control, passing False and True
					' respectively to SelectNextControl.
					If e.KeyCode = Keys.F7 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
					ElseIf e.KeyCode = Keys.F8 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
					ElseIf e.KeyCode = Keys.F12 Then
						' F12 and F11 only highlight their buttons; Alt+S and Alt+C actually run
						' the button actions.
						_cfg.Fields.MainSaveButton.Highlight()
					ElseIf (e.Alt And e.KeyCode = Keys.S) Then
						' The shortcut acts only when Save is currently allowed, so a dirty but
						' incomplete record cannot be saved from the keyboard;
						' MainSaveButton_Click repeats the same check.
						If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
							.Fields.MainSaveButton.Select()
							.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If
					ElseIf e.KeyCode = Keys.F11 Then
						_cfg.Fields.MainCancelButton.Highlight()
					ElseIf (e.Alt And e.KeyCode = Keys.C) Then
						If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
							.Fields.MainCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
					End If
				End With

			Catch ex As ScreenDataException
				' A ScreenDataException carries its message, parameter text and user-facing
				' message into SetAbortAndClose; any other exception passes only the exception
				' itself.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
						"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxAlimony_Paid\TaxAlimony_Paid.Editor\BusinessLogic.vb", "KeyDown")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
						"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxAlimony_Paid\TaxAlimony_Paid.Editor\BusinessLogic.vb", "KeyDown")
			Finally
				' Runs after either catch and also if the abort flag was already set earlier, so a
				' prior critical error is reported here too.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


		''' <summary>
		''' Reloads three tax-return facts whenever the return ID changes. These facts feed GetState
		''' and PostInitialise. The handler does not mark the record dirty or refresh permissions.
		''' </summary>
		Public Sub TaxReturnID_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					' With no return ID, the flags fall back to False and VersionNo to Nothing, so
					' no return-based read-only rule applies.
					If .TaxReturnID IsNot Nothing Then
						' Each field does its own TaxReturn_Simple.Get by ID, so one ID change
						' costs three lookups.
						.InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).
								GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
					Else
						.InclSpouse_IsNo = False
					End If
					If .TaxReturnID IsNot Nothing Then
						.TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).
											GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
					Else
						.TaxReturnStatusID_IsFinal = False
					End If

					If .TaxReturnID IsNot Nothing Then
						' Read as Integer? so a missing version stays Nothing rather than 0.
						.VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).
											GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO, True)
					Else
						.VersionNo = Nothing
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
						"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxAlimony_Paid\TaxAlimony_Paid.Editor\BusinessLogic.vb", "TaxReturnID_TextChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
						"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxAlimony_Paid\TaxAlimony_Paid.Editor\BusinessLogic.vb", "TaxReturnID_TextChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


		Public Sub AgreementDateDatePicker_ValueChanged(sender As Object, e As EventArgs)

			Try
				With _cfg.Fields

					' Any edit marks the binder dirty and re-evaluates button permissions. Save
					' can then become enabled as soon as the last required field is filled.
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.GotFocus)

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
						"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxAlimony_Paid\TaxAlimony_Paid.Editor\BusinessLogic.vb", "AgreementDateDatePicker_ValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
						"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxAlimony_Paid\TaxAlimony_Paid.Editor\BusinessLogic.vb", "AgreementDateDatePicker_ValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Same dirty-and-refresh pattern as the date picker, run on each text change.
		''' </summary>
		Public Sub AlimonyAmtTextBox_TextChanged(sender As Object, e As EventArgs)

			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.GotFocus)

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
						"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxAlimony_Paid\TaxAlimony_Paid.Editor\BusinessLogic.vb", "AlimonyAmtTextBox_TextChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
						"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxAlimony_Paid\TaxAlimony_Paid.Editor\BusinessLogic.vb", "AlimonyAmtTextBox_TextChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.GotFocus)

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
						"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxAlimony_Paid\TaxAlimony_Paid.Editor\BusinessLogic.vb", "CurrencyIDComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
						"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxAlimony_Paid\TaxAlimony_Paid.Editor\BusinessLogic.vb", "CurrencyIDComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		Public Sub SocialSecurityNoTextBox_TextChanged(sender As Object, e As EventArgs)

			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.GotFocus)

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
						"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxAlimony_Paid\TaxAlimony_Paid.Editor\BusinessLogic.vb", "SocialSecurityNoTextBox_TextChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
						"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxAlimony_Paid\TaxAlimony_Paid.Editor\BusinessLogic.vb", "SocialSecurityNoTextBox_TextChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.GotFocus)

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
						"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxAlimony_Paid\TaxAlimony_Paid.Editor\BusinessLogic.vb", "TSJTypeIDComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
						"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxAlimony_Paid\TaxAlimony_Paid.Editor\BusinessLogic.vb", "TSJTypeIDComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub


#Region " Methods (Main Form) "

		''' <summary>
		''' Sets only the modal permission layer of the three main buttons. The state layer is set
		''' separately by RefreshState.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

			With _cfg.Fields
				Dim curIsDirty As Boolean = _cfg.DataBinder.IsDirty
				Dim newIsValid As Boolean = True
				If Not (Main_IsValid()) Then
					newIsValid = False
				End If

				' Only records the latest dirty value; nothing in this class reads _lastIsDirty
				' back.
				If curIsDirty <> _lastIsDirty Then
					_lastIsDirty = curIsDirty
				End If

				' Example: a new record is edited with all six required values present, so Save is
				' Allow. If SocialSecurityNo is then cleared, Main_IsValid fails and Save becomes
				' Disabled although the record is still dirty.
				If curIsDirty = True AndAlso newIsValid <> False Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				' A clean screen restores the button's default caption; a dirty one shows
				' "&Cancel", with Alt+C as the accelerator.
				If curIsDirty = False Then .MainCancelButton.ResetCaption() Else .MainCancelButton.Caption = "&Cancel"

				.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allow

				' Delete needs an existing record; a new record has no TaxAlimonyID, so Delete
				' stays disabled.
				If .TaxAlimonyID IsNot Nothing Then
					.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
				Else

					.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If
			End With

		End Sub

		''' <summary>
		''' Completeness check: the return ID and five editor values must all be non-Nothing. It
		''' returns False at the first missing one and does not validate content.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			With _cfg.Fields
				If .TaxReturnID Is Nothing Then Return False
				If .AgreementDateDatePicker.Value Is Nothing Then Return False
				If .AlimonyAmtTextBox.Value Is Nothing Then Return False
				If .CurrencyIDComboBox.SelectedValue Is Nothing Then Return False
				If .SocialSecurityNoTextBox.Value Is Nothing Then Return False
				If .TSJTypeIDComboBox.SelectedValue Is Nothing Then Return False
			End With
			Return True
		End Function

		''' <summary>
		''' ExactMatch against True or 1 turns each possibly empty field into a plain flag. A null
		''' TaxAlimonyID is passed as the first flag and a non-null one as the second.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields
				Return New State(.TaxAlimonyID Is Nothing,
						.TaxAlimonyID IsNot Nothing,
												Common.Helpers.GeneralHelpers.ExactMatch(.HasProformaData, True),
												Common.Helpers.GeneralHelpers.ExactMatch(.InclSpouse_IsNo, True),
												Common.Helpers.GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True),
												Common.Helpers.GeneralHelpers.ExactMatch(.VersionNo, 1)
												)

			End With
		End Function

		''' <summary>
		''' Recomputes the snapshot and re-applies read-only rules. Reset, then rules, then apply
		''' must stay in that order.
		''' </summary>
		Public Sub RefreshState()

			Try
				With _cfg.Fields
					_currentState = GetState()

					' Without the reset, a ReadOnly set under an earlier state would survive after
					' the condition stopped holding.
					.MainSaveButton.ControlPermissions.ResetState()
					.MainDeleteButton.ControlPermissions.ResetState()

					.AgreementDateDatePicker.ControlPermissions.ResetState()
					.AlimonyAmtTextBox.ControlPermissions.ResetState()
					.CurrencyIDComboBox.ControlPermissions.ResetState()
					.SocialSecurityNoTextBox.ControlPermissions.ResetState()
					.TSJTypeIDComboBox.ControlPermissions.ResetState()

					' Rules only ever set ReadOnly and never clear it, so several rules on one
					' control act as an OR. Example: HasProformaData True and IsFinal False make
					' AgreementDate, SocialSecurityNo and TSJType read-only, while AlimonyAmt and
					' Currency stay editable.
					If _currentState.HasProformaData Then
						.AgreementDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If _currentState.TaxReturnStatusID_IsFinal Then
						.AgreementDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If _currentState.TaxReturnStatusID_IsFinal Then
						.AlimonyAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If _currentState.TaxReturnStatusID_IsFinal Then
						.CurrencyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If _currentState.HasProformaData Then
						.SocialSecurityNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If _currentState.TaxReturnStatusID_IsFinal Then
						.SocialSecurityNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If _currentState.HasProformaData Then
						.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If _currentState.InclSpouse_IsNo Then
						.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If _currentState.TaxReturnStatusID_IsFinal Then
						.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					' TSJType is locked under four conditions: proforma data, InclSpouse_IsNo, a
					' final return, or version 1.
					If _currentState.VersionNoEquals1 Then
						.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					' A final return also locks Save and Delete at the state layer, independent of
					' dirtiness or validity.
					If _currentState.TaxReturnStatusID_IsFinal Then
						.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
						.MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					' Nothing takes effect on the controls until these calls; the cancel button is
					' neither reset nor applied here.
					.AgreementDateDatePicker.ControlPermissions.ApplyPermissionType()
					.AlimonyAmtTextBox.ControlPermissions.ApplyPermissionType()
					.CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
					.SocialSecurityNoTextBox.ControlPermissions.ApplyPermissionType()
					.TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()

					.MainSaveButton.ControlPermissions.ApplyPermissionType()
					.MainDeleteButton.ControlPermissions.ApplyPermissionType()
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
						"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxAlimony_Paid\TaxAlimony_Paid.Editor\BusinessLogic.vb", "RefreshState")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
						"C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxAlimony_Paid\TaxAlimony_Paid.Editor\BusinessLogic.vb", "RefreshState")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Saves only when Save is currently allowed and Main_PreSave agrees. What happens after a
		''' successful save depends on IsCloseOnSave and IsResetOnSave.
		''' </summary>
		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			Dim canClose As Boolean = True

			With _cfg.Fields
				If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
					' A False from Main_PreSave stops the save silently; the screen stays as it
					' is.
					If _cfg.DataBinder.Main_PreSave() Then
						Dim isSaved As Boolean = _cfg.DataBinder.Main_Save()

						If isSaved And canClose Then
							If _cfg.IsCloseOnSave Then
								_cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
							ElseIf Not _cfg.IsResetOnSave Then
								_cfg.IsInitialised = False
								_cfg.SpawnParameters.TaxAlimonyID = .TaxAlimonyID
								_cfg.Refresh()

							End If
						End If
						' This check is separate from the close branch, so with both flags set it
						' runs after DialogResult has been set. It re-initialises without passing
						' the saved ID.
						If isSaved And canClose AndAlso _cfg.IsResetOnSave Then
							_cfg.IsInitialised = False
							_cfg.Refresh()
						End If
					End If
				End If
			End With

		End Sub

		''' <summary>
		''' Closes with Cancel immediately and does not prompt even when there are unsaved changes.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				_cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
				_cfg.DialogForm.Close()
			End With
		End Sub

		''' <summary>
		''' Asks for confirmation first; a No answer or a failed Delete leaves the dialog open and
		''' unchanged.
		''' </summary>
		Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields
				Dim dr As Windows.Forms.DialogResult = RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)

				If dr = Windows.Forms.DialogResult.Yes Then
					If _cfg.DataBinder.Delete() Then
						' Only a successful delete sets OK, which tells the caller that data
						' changed.
						_cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
					End If
				End If
			End With

		End Sub


#End Region


#End Region


	End Class

End Namespace
