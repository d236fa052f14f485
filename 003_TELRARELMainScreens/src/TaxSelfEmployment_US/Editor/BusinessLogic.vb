' Drives the self-employment editor screen: handlers react to key presses and field changes, look
' up related address, currency, tax return and yes/no answer records, mark the screen dirty, and
' recompute which buttons and inputs are usable. Two permission passes work side by side.
' Main_RefreshControlPermissions sets modal permissions on Save, Cancel and Delete from the dirty
' flag, Main_IsValid and the record ID. RefreshState builds a State snapshot through GetState and
' disables inputs by version, home use, proforma and spouse flags. Caption handlers add an
' asterisk under the same conditions Main_IsValid uses to require a value.
Option Explicit On
Option Infer Off
Option Strict Off

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Exceptions
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Settings

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxSelfEmployment_US
Imports TELRAREL.Main.Screens.TaxSelfEmployment_US.BusinessLogic
Imports TELRAREL.Main.Screens.TaxSelfEmploymentJurisdiction_US

Imports RalnoRo.WinForms.Constants


Namespace TaxSelfEmployment_US.Editor
''' <summary>
''' Holds no screen data of its own; every read and write goes through the Configuration passed to
''' the constructor, using its Fields, DataBinder, dialog form and abort flag.
''' </summary>
Public Class BusinessLogic
	Private ReadOnly _cfg As Configuration
	
	''' <summary>
	''' Returns the snapshot taken by the last RefreshState call without recomputing it, so it can
	''' lag behind field edits made since then.
	''' </summary>
	Friend ReadOnly Property CurrentState() As State
		Get
			Return _currentState
		End Get
	End Property
	
	''' <summary>
	''' Written only by RefreshState, which the used-home handler calls.
	''' </summary>
	Private _currentState As State 'Set By RefreshState.  Read Only to external users.

	Public Sub New(ByVal config As Configuration)
		_cfg = config
	End Sub

	''' <summary>
	''' Opens the address editor as a dialog seeded with the current AddressID and, unless the user
	''' cancels, adopts the address ID it returns. The returned fields are cast before the result is
	''' checked. It then re-reads the full address text, marks the screen dirty and refreshes button
	''' permissions, in that order, so validation sees the new AddressID. No Try block surrounds
	''' this handler, so its exceptions reach the caller.
	''' </summary>
	Public Sub MAIN_EDITADDRESSBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		With _cfg.Fields
			Dim res As RalnoRo.WinForms.Layout.Screens.ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog( _
					GetType(TELRAREL.Main.Screens.Address.Editor.Configuration), _
					New TELRAREL.Main.Screens.Address.Editor.SpawnParameters() With {.AddressID = _cfg.Fields.AddressID})
			Dim addressFields As TELRAREL.Main.Screens.Address.Editor.Fields = CType(res.Fields, TELRAREL.Main.Screens.Address.Editor.Fields)

			If res.Result <> System.Windows.Forms.DialogResult.Cancel Then
				.AddressID = addressFields.AddressID

				' These calls go through the configuration's BusinessLogic rather than Me.
				_cfg.BusinessLogic.AddressID_TextChanged(sender, e)
				_cfg.DataBinder.IsDirty = True
				_cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.FieldChanged, Nothing)
			End If
		End With
	End Sub

	''' <summary>
	''' F7 and F8 call SelectNextControl with False and True, F12 and F11 highlight Save and Cancel,
	''' and Alt+S or Alt+C act on those buttons only when their current permission is Enabled.
	''' </summary>
	Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
		Try
			With _cfg
				If e.KeyCode = System.Windows.Forms.Keys.F7 Then
					_cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, System.Windows.Forms.Control), False)
				ElseIf e.KeyCode = System.Windows.Forms.Keys.F8 Then
					_cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, System.Windows.Forms.Control), True)
				ElseIf e.KeyCode = System.Windows.Forms.Keys.F12 Then
					_cfg.Fields.MainSaveButton.Highlight()
				ElseIf (e.Alt And e.KeyCode = System.Windows.Forms.Keys.S) Then
					If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
						' Focus moves to the button before the save handler runs; that handler
						' ignores sender and e, so Nothing is passed.
						.Fields.MainSaveButton.Select()
						.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If
				ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then
					_cfg.Fields.MainCancelButton.Highlight()
				ElseIf (e.Alt And e.KeyCode = System.Windows.Forms.Keys.C) Then
					If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
						.Fields.MainCancelButton.Select()
						' Cancelling from the keyboard closes the dialog just like the button,
						' with no check for unsaved changes.
						.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
				End If
			End With

		Catch ex As ScreenDataException
			' A ScreenDataException carries its own message, parameter text and user message into
			' the abort; any other exception is passed alone.
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			' The Finally block runs whether or not an exception occurred, so an abort flag set
			' earlier also raises the critical error here; every wrapped handler below repeats
			' this pattern.
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Fills the full-address box from the Address record for the current AddressID; an empty ID
	''' clears the box. MAIN_EDITADDRESSBUTTON_Click calls it after a new address is chosen.
	''' </summary>
	Public Sub AddressID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				If Not .AddressID Is Nothing Then
					.FullAddressTextBox.Value = _
							RENNONOR.DataLayer.Address.Get(.AddressID, Nothing).GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Address.Fields.FULLADDRESS, True)
				Else 'no value'
					.FullAddressTextBox.Value = Nothing
				End If
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Shows the currency code for CurrencyID by the same lookup pattern; neither this nor the
	''' address handler marks the screen dirty.
	''' </summary>
	Public Sub CurrencyID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				If Not .CurrencyID Is Nothing Then
					.CurrencyCodeTextBox.Value = _
							RENNONOR.DataLayer.Currency.Get(.CurrencyID, False, False, Nothing).GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Currency.Fields.CURRENCYCODE, True)
				Else 'no value'
					.CurrencyCodeTextBox.Value = Nothing
				End If
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Adds the asterisk to the start date label while HasNoProformaData is set, matching the
	''' Main_IsValid rule that then demands a start date.
	''' </summary>
	Public Sub HasNoProformaData_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				If .HasNoProformaData Then 'No Proforma'
					.StartDateDatePicker_Label.Caption = "Date Started or Incorporated: *"
				Else
					.StartDateDatePicker_Label.Caption = "Date Started or Incorporated: "
				End If
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Copies the spouse flag, three version flags and the version number from the tax return into
	''' Fields, each through its own TaxReturn_Simple lookup, and runs the matching caption handler
	''' after each version flag. With no TaxReturnID the flags fall back to False and VersionNo to
	''' Nothing. It neither marks the screen dirty nor calls RefreshState, so version-driven control
	''' states stay as they were until RefreshState runs.
	''' </summary>
	Public Sub TaxReturnID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				If Not .TaxReturnID Is Nothing Then
					.InclSpouse_IsNo = _
							RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
				Else 'no value'
					.InclSpouse_IsNo = False
				End If
				If Not .TaxReturnID Is Nothing Then
					.IsVersion2OrGreater = _
							RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.ISVERSION2ORGREATER, True)
				Else 'no value'
					.IsVersion2OrGreater = False
				End If
				' The caption handler reads IsVersion2OrGreater, so it must follow the assignment
				' above; the same holds for the two handlers below.
				IsVersion2OrGreater_TextChanged(sender, e)
				If Not .TaxReturnID Is Nothing Then
					.IsVersion3OrLess = _
							RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.ISVERSION3ORLESS, True)
				Else 'no value'
					.IsVersion3OrLess = False
				End If
				IsVersion3OrLess_TextChanged(sender, e)
				If Not .TaxReturnID Is Nothing Then
					.IsVersion4OrGreater = _
							RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.ISVERSION4ORGREATER, True)
				Else 'no value'
					.IsVersion4OrGreater = False
				End If
				IsVersion4OrGreater_TextChanged(sender, e)
				If Not .TaxReturnID Is Nothing Then
					.VersionNo = _
							RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO, True)
				Else 'no value'
					.VersionNo = Nothing
				End If
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Reloads the activity list for the chosen area. The previous activity selection is cleared
	''' first, so a value from another area cannot stay selected. With no area chosen, the activity
	''' combo is disabled through its dependency permission.
	''' </summary>
	Public Sub BusinessActivityAreaIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				.BusinessActivityIDComboBox.SelectedValue = Nothing
				If Not .BusinessActivityAreaIDComboBox.SelectedValue Is Nothing Then
					.BusinessActivityIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
					SCREENDATA.BusinessActivityIDComboBox_CACHEITEM = RENNONOR.DataLayer.BusinessActivity.Get(Nothing, .BusinessActivityAreaIDComboBox.SelectedValue, Nothing)
					' A failed lookup throws into this method's own Catch, which flags the screen
					' for abort and close.
					If Not SCREENDATA.BusinessActivityIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.BusinessActivityIDComboBox_CACHEITEM, False, False)
					' IsSuppressEvents brackets only the Initialize call; clearing the selection
					' above happens outside it.
					WFSV.IsSuppressEvents = True
					.BusinessActivityIDComboBox.Initialize(SCREENDATA.BusinessActivityIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.BusinessActivity.Fields.BUSINESSACTIVITYID, TELRAREL.Common.DAL.Silos.BusinessActivity.Fields.BUSINESSACTIVITYFULLNAME)
					WFSV.IsSuppressEvents = False
				Else 'no value'
					.BusinessActivityIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
				End If

				' Marking dirty before refreshing permissions lets the refresh see the change and
				' decide whether Save can appear.
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FieldChanged, Nothing)
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Plain input changes only mark the screen dirty and rerun Main_RefreshControlPermissions, so
	''' Save appears once every required value is present; the other text, date and combo handlers
	''' below follow the same two steps.
	''' </summary>
	Public Sub BusinessNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FieldChanged, Nothing)
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	Public Sub BusinessSqFtTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FieldChanged, Nothing)
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	Public Sub ExpenseYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FieldChanged, Nothing)
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	Public Sub HomeSqFtTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FieldChanged, Nothing)
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	Public Sub IncomeTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FieldChanged, Nothing)
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	Public Sub NotesTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FieldChanged, Nothing)
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	Public Sub OtherBusinessActivityNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FieldChanged, Nothing)
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' A date change counts as an ordinary edit and leaves the proforma caption alone.
	''' </summary>
	Public Sub StartDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FieldChanged, Nothing)
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	Public Sub TSJTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FieldChanged, Nothing)
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Any change to the used-home answer clears both square-footage values, whether an answer is
	''' selected or not, then derives UsedHome_IsYes from the answer's ISYES column. Order matters:
	''' the flag is set before the caption handler and Main_IsValid read it, and RefreshState comes
	''' last because GetState reads the combo's selected row.
	''' </summary>
	Public Sub UsedHomeYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				If .UsedHomeYNAnswerIDComboBox.SelectedValue Is Nothing Then
					.BusinessSqFtTextBox.Value = Nothing
				End If
				If Not .UsedHomeYNAnswerIDComboBox.SelectedValue Is Nothing Then
					.BusinessSqFtTextBox.Value = Nothing
				End If
				If .UsedHomeYNAnswerIDComboBox.SelectedValue Is Nothing Then
					.HomeSqFtTextBox.Value = Nothing
				End If
				If Not .UsedHomeYNAnswerIDComboBox.SelectedValue Is Nothing Then
					.HomeSqFtTextBox.Value = Nothing
				End If
				If Not .UsedHomeYNAnswerIDComboBox.SelectedValue Is Nothing Then
					.UsedHome_IsYes = _
							RENNONOR.DataLayer.YNAnswer.Get(False, .UsedHomeYNAnswerIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISYES, True)
				Else 'no value'
					' No answer counts as not yes, so the square-footage values are then not
					' required.
					.UsedHome_IsYes = False
				End If
				UsedHome_IsYes_TextChanged(sender, e)

				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FieldChanged, Nothing)
				' Unlike the plain field handlers, this one recomputes control states, since the
				' square-footage inputs depend on the answer.
				RefreshState()
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Version 2 or later requires the used-home answer, matching the check in Main_IsValid.
	''' </summary>
	Public Sub IsVersion2OrGreater_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				If .IsVersion2OrGreater Then 'Version 2 or Greater'
					.UsedHomeYNAnswerIDComboBox_Label.Caption = "Used Home?: *"
				Else
					.UsedHomeYNAnswerIDComboBox_Label.Caption = "Used Home?: "
				End If
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Version 3 or earlier requires the legacy activity name, matching Main_IsValid.
	''' </summary>
	Public Sub IsVersion3OrLess_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				If .IsVersion3OrLess Then 'Version 3 or Less'
					.OtherBusinessActivityNameTextBox_Label.Caption = "Business Activity (legacy): *"
				Else
					.OtherBusinessActivityNameTextBox_Label.Caption = "Business Activity (legacy): "
				End If
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Version 4 or later requires both the activity area and the activity, matching the two checks
	''' in Main_IsValid.
	''' </summary>
	Public Sub IsVersion4OrGreater_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				If .IsVersion4OrGreater Then 'Version 4 or Greater'
					.BusinessActivityAreaIDComboBox_Label.Caption = "IRS Business Activity Area: *"
				Else
					.BusinessActivityAreaIDComboBox_Label.Caption = "IRS Business Activity Area: "
				End If
				If .IsVersion4OrGreater Then 'Version 4 or Greater'
					.BusinessActivityIDComboBox_Label.Caption = "IRS Business Activity: *"
				Else
					.BusinessActivityIDComboBox_Label.Caption = "IRS Business Activity: "
				End If
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' A yes answer requires both square-footage values, matching Main_IsValid.
	''' </summary>
	Public Sub UsedHome_IsYes_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				If .UsedHome_IsYes Then 'Used Home'
					.BusinessSqFtTextBox_Label.Caption = "Business Sq Ft: *"
				Else
					.BusinessSqFtTextBox_Label.Caption = "Business Sq Ft: "
				End If
				If .UsedHome_IsYes Then 'Used Home'
					.HomeSqFtTextBox_Label.Caption = "Home Sq Ft: *"
				Else
					.HomeSqFtTextBox_Label.Caption = "Home Sq Ft: "
				End If
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Picking an activity only marks the screen dirty; the area handler is what reloads this list.
	''' </summary>
	Public Sub BusinessActivityIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FieldChanged, Nothing)
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Mirrors the dirty flag seen by the last Main_RefreshControlPermissions call.
	''' </summary>
	Private _ScreenDirty As Boolean

	''' <summary>
	''' Sets modal permissions for the three main buttons. Example: an edited new record with every
	''' required value gets Save enabled, a Cancel caption and Delete hidden. The same record with
	''' the business name blank gets Save hidden instead.
	''' </summary>
	Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)
		With _cfg.Fields
			Dim screenIsDirty As Boolean = _cfg.DataBinder.IsDirty
			Dim screenIsValid As Boolean = True

			If Not Me.Main_IsValid() Then
				screenIsValid = False
			End If

			If Not _ScreenDirty = screenIsDirty Then
				_ScreenDirty = screenIsDirty
			End If

			' Comparison binds tighter than Not, so Not screenIsValid = False equals
			' screenIsValid: Save is enabled only when dirty and valid, and is hidden rather than
			' disabled otherwise.
			If screenIsDirty AndAlso Not screenIsValid = False Then
				.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
			Else
				.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
			End If

			' A clean screen gets the Cancel button's default caption back; a dirty one shows
			' Cancel, with the ampersand making C its access key.
			If Not screenIsDirty Then
				.MainCancelButton.ResetCaption()
			Else
				.MainCancelButton.Caption = "&Cancel"
			End If
			.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

			' Delete is offered only for a record that already has a TaxSelfEmploymentID.
			If Not .TaxSelfEmploymentID Is Nothing Then
				.MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
			Else
				.MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
			End If

		End With

	End Sub

	''' <summary>
	''' Returns False at the first required value that is missing; a conditional requirement applies
	''' only while its flag is set. Example: with UsedHome_IsYes True and BusinessSqFtTextBox empty
	''' it returns False and Save stays hidden, while with UsedHome_IsYes False the empty box
	''' passes.
	''' </summary>
	Public Function Main_IsValid() As Boolean
		With _cfg.Fields
			If .AddressID Is Nothing Then Return False

			If .TaxReturnID Is Nothing Then Return False

			' Version checks use the flags copied by TaxReturnID_TextChanged, not VersionNo.
			If .IsVersion4OrGreater AndAlso .BusinessActivityAreaIDComboBox.SelectedValue Is Nothing Then Return False

			If .BusinessNameTextBox.Value Is Nothing Then Return False

			If .UsedHome_IsYes AndAlso .BusinessSqFtTextBox.Value Is Nothing Then Return False

			If .ExpenseYNAnswerIDComboBox.SelectedValue Is Nothing Then Return False

			If .UsedHome_IsYes AndAlso .HomeSqFtTextBox.Value Is Nothing Then Return False

			If .IncomeTextBox.Value Is Nothing Then Return False

			If .IsVersion3OrLess AndAlso .OtherBusinessActivityNameTextBox.Value Is Nothing Then Return False

			If .HasNoProformaData AndAlso .StartDateDatePicker.Value Is Nothing Then Return False

			If .TSJTypeIDComboBox.SelectedValue Is Nothing Then Return False

			If .IsVersion2OrGreater AndAlso .UsedHomeYNAnswerIDComboBox.SelectedValue Is Nothing Then Return False

			If .IsVersion4OrGreater AndAlso .BusinessActivityIDComboBox.SelectedValue Is Nothing Then Return False

		End With

		Return True
	End Function

	''' <summary>
	''' Builds the State snapshot. Its arguments are, in order: no record ID, has a record ID,
	''' HasProformaData is True, InclSpouse_IsNo is True, the used-home answer is missing or not
	''' yes, and VersionNo at least 4, below 4 and equal to 1. OrElse keeps SelectedDataRow from
	''' being read when nothing is selected, and the test uses the row's ISYES rather than
	''' UsedHome_IsYes.
	''' </summary>
	Protected Function GetState() As State
		With _cfg.Fields
			Return New State(.TaxSelfEmploymentID Is Nothing, Not .TaxSelfEmploymentID Is Nothing, GeneralHelpers.ExactMatch(.HasProformaData, True), GeneralHelpers.ExactMatch(.InclSpouse_IsNo, True), .UsedHomeYNAnswerIDComboBox.SelectedValue Is Nothing OrElse Not GeneralHelpers.ExactMatch(.UsedHomeYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISYES), True), GeneralHelpers.GreaterThanOrEqual(.VersionNo, 4), GeneralHelpers.LessThan(.VersionNo, 4), GeneralHelpers.ExactMatch(.VersionNo, 1))
		End With
	End Function

	''' <summary>
	''' Recomputes control states in three passes: reset each listed control, mark some Disabled
	''' from a fresh State, then apply. The reset is needed because the middle pass only ever sets
	''' Disabled; without it, a control disabled by an earlier state would stay disabled after its
	''' condition cleared.
	''' </summary>
	Public Sub RefreshState()
		Try

			'Declare locals.
			Dim screenFields As Fields = _cfg.Fields

			'Define Control States
			_currentState = GetState()

			'Reset All Control States.
			screenFields.MainSaveButton.ControlPermissions.ResetState()
			screenFields.MainDeleteButton.ControlPermissions.ResetState()
			screenFields.BusinessActivityAreaIDComboBox.ControlPermissions.ResetState()
			screenFields.BusinessSqFtTextBox.ControlPermissions.ResetState()
			screenFields.HomeSqFtTextBox.ControlPermissions.ResetState()
			screenFields.OtherBusinessActivityNameTextBox.ControlPermissions.ResetState()
			screenFields.StartDateDatePicker.ControlPermissions.ResetState()
			screenFields.TSJTypeIDComboBox.ControlPermissions.ResetState()
			screenFields.UsedHomeYNAnswerIDComboBox.ControlPermissions.ResetState()
			screenFields.BusinessActivityIDComboBox.ControlPermissions.ResetState()

			' Several conditions can target one control, and any single true one disables it.
			' Example: with VersionNoEquals1 set, the square-footage boxes, start date, TSJ type
			' and used-home combo are disabled whatever the home answer or proforma flag.
			If _currentState.VersionNo_LessThan4 Then screenFields.BusinessActivityAreaIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
			If _currentState.VersionNo_LessThan4 Then screenFields.BusinessActivityIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
			If _currentState.UsedHomeYNAnswerIDComboBox_IsNotYes Then screenFields.BusinessSqFtTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
			If _currentState.VersionNoEquals1 Then screenFields.BusinessSqFtTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
			If _currentState.UsedHomeYNAnswerIDComboBox_IsNotYes Then screenFields.HomeSqFtTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
			If _currentState.VersionNoEquals1 Then screenFields.HomeSqFtTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
			If _currentState.VersionNo_GreaterThanOrEqualTo4 Then screenFields.OtherBusinessActivityNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
			If _currentState.HasProformaData Then screenFields.StartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Disabled
			If _currentState.VersionNoEquals1 Then screenFields.StartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Disabled
			If _currentState.InclSpouse_IsNo Then screenFields.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
			If _currentState.VersionNoEquals1 Then screenFields.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
			If _currentState.VersionNoEquals1 Then screenFields.UsedHomeYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

			'Apply control permissions.
			screenFields.BusinessActivityAreaIDComboBox.ControlPermissions.ApplyPermissionType()
			screenFields.BusinessSqFtTextBox.ControlPermissions.ApplyPermissionType()
			screenFields.HomeSqFtTextBox.ControlPermissions.ApplyPermissionType()
			screenFields.OtherBusinessActivityNameTextBox.ControlPermissions.ApplyPermissionType()
			screenFields.StartDateDatePicker.ControlPermissions.ApplyPermissionType()
			screenFields.TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
			screenFields.UsedHomeYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
			screenFields.BusinessActivityIDComboBox.ControlPermissions.ApplyPermissionType()
			' Save and Delete get no state condition above; they are only reset and reapplied
			' here.
			screenFields.MainSaveButton.ControlPermissions.ApplyPermissionType()
			screenFields.MainDeleteButton.ControlPermissions.ApplyPermissionType()

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Saves only when Save is currently enabled and Main_PreSave agrees. After a successful
	''' Main_Save, IsCloseOnSave gives the dialog an OK result. Otherwise, unless IsResetOnSave is
	''' set, the screen reloads by the saved record's ID. IsResetOnSave reloads without setting an
	''' ID and is checked on its own, so it also runs when IsCloseOnSave is set.
	''' </summary>
	Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim can As Boolean = True

		With _cfg.Fields
			If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave Then
				Dim res As Boolean = _cfg.DataBinder.Main_Save
				If res And can Then
					If _cfg.IsCloseOnSave Then
						_cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
					ElseIf Not _cfg.IsResetOnSave Then
						_cfg.IsInitialised = False
						' The ID is taken from Fields after Main_Save, so the reload opens the
						' record just saved.
						_cfg.SpawnParameters.TaxSelfEmploymentID = .TaxSelfEmploymentID
						_cfg.Refresh()
					End If
				End If

				If res And can AndAlso _cfg.IsResetOnSave Then
					_cfg.IsInitialised = False
					_cfg.Refresh()
				End If
			End If
		End With
	End Sub

	''' <summary>
	''' Cancels without checking for unsaved changes; the dialog result becomes Cancel before the
	''' form closes.
	''' </summary>
	Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		With _cfg.Fields
			_cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
			_cfg.DialogForm.Close()
		End With
	End Sub

	''' <summary>
	''' AndAlso runs Delete only after a Yes answer, and the dialog result becomes OK only when
	''' Delete returns True; otherwise the screen stays as it is.
	''' </summary>
	Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		With _cfg.Fields
			If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = System.Windows.Forms.DialogResult.Yes AndAlso _cfg.DataBinder.Delete Then _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
		End With
	End Sub
End Class
End Namespace
