' Drives the tax dependent editor screen: it reacts to keyboard shortcuts and field edits, and it
' decides which inputs and buttons the user may use. The form's events call the handlers here.
' Each handler marks the data binder dirty, recomputes the Save, Cancel and Delete button
' permissions through Main_RefreshControlPermissions, and, when a controlling answer changes,
' clears its dependent fields and calls RefreshState. RefreshState takes a State snapshot from
' GetState and applies read-only rules. Every handler sends failures through the shared
' Configuration abort flag, which MainForm.ScreenCriticalError acts on.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxDependent.Editor
''' <summary>
''' Holds no field state of its own beyond the configuration and the last computed State; all
''' control access goes through _cfg.Fields, _cfg.DataBinder and _cfg.DialogForm.
''' </summary>
Public Class BusinessLogic

  ''' <summary>
  ''' Shared screen context that supplies the controls, data binder, dialog form, spawn parameters
  ''' and abort flags used by every method here.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' The configuration is stored as given; every method dereferences it, so it must be set before
  ''' any event is wired.
  ''' </summary>
  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Maps F7/F8 to control navigation, F12/F11 to highlighting Save/Cancel, and Alt+S/Alt+C to
  ''' actually saving or cancelling. Keys it does not match fall through with no effect.
  ''' </summary>
  Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
    ' The Finally block still runs after each early Return below, so an abort raised inside a
    ' shortcut action is reported before the method exits.
    Try
      With _cfg
        ' F7 passes False and F8 passes True as the second argument, so the two keys move focus in
        ' opposite directions from the active control.
        If e.KeyCode = Keys.F7 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          Return
        ElseIf e.KeyCode = Keys.F8 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          Return
        ElseIf e.KeyCode = Keys.F12 Then
          ' F12 only highlights the Save button; it does not save, unlike Alt+S below.
          _cfg.Fields.MainSaveButton.Highlight()
          Return
        ElseIf e.Alt And e.KeyCode = Keys.S Then
          ' The shortcut is honoured only when the Save button currently has Full permission; with
          ' Unavailable or ReadOnly permission the key press is swallowed without saving.
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            .Fields.MainSaveButton.Select()
            ' MainSaveButton_Click has no Try of its own, so any exception from the save path is
            ' caught by this method's handlers.
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
          Return
        ElseIf e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()
          Return
        ElseIf e.Alt And e.KeyCode = Keys.C Then
          ' The Alt+C path is gated the same way as Alt+S, on the Cancel button's current
          ' permission being Full.
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
          Return
        End If
      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' IsAbortAndClose is checked whether or not this call threw, so an abort flagged earlier is
      ' also reported here.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub


  'TextBox TaxReturnID Events
  'TextBox TaxReturnID TextChanged Event
  Public Sub TaxReturnID_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        ' With an ID, the flag is read from the return's record through the data layer; with no
        ' ID, it falls back to False, so a screen without a return never treats the return as
        ' final.
        If .TaxReturnID.HasValue Then
          .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
        Else
          .TaxReturnStatusID_IsFinal = False
        End If
      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  'DateTimePicker BirthDateDatePicker Events
  'DateTimePicker BirthDateDatePicker ValueChanged Event
  Public Sub BirthDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        ' Setting IsDirty before the permission refresh matters, because
        ' Main_RefreshControlPermissions reads it to enable Save and rename Cancel.
        _cfg.DataBinder.IsDirty = True
        ' The interaction type argument is always 0 from these handlers.
        Main_RefreshControlPermissions(0)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  'TextBox CompositeSocialSecurityNoTextBox Events
  'TextBox CompositeSocialSecurityNoTextBox TextChanged Event
  Public Sub CompositeSocialSecurityNoTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(0)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  'ComboBox ContributionYNAnswerIDComboBox Events
  'ComboBox ContributionYNAnswerIDComboBox SelectedValueChanged Event
  Public Sub ContributionYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(0)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  'DateTimePicker EndDateDatePicker Events
  'DateTimePicker EndDateDatePicker ValueChanged Event
  Public Sub EndDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(0)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  'TextBox FirstNameTextBox Events
  'TextBox FirstNameTextBox TextChanged Event
  Public Sub FirstNameTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(0)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  'ComboBox FTEYNAnswerIDComboBox Events
  'ComboBox FTEYNAnswerIDComboBox SelectedValueChanged Event
  Public Sub FTEYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(0)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  'ComboBox GreenCardYNAnswerIDComboBox Events
  'ComboBox GreenCardYNAnswerIDComboBox SelectedValueChanged Event
  Public Sub GreenCardYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        ' Each Is Nothing / Not Is Nothing pair covers both outcomes, so the dependent combo is
        ' cleared whatever the green card selection now is.
        If .GreenCardYNAnswerIDComboBox.SelectedValue Is Nothing Then .ContributionYNAnswerIDComboBox.SelectedValue = Nothing
        If Not .GreenCardYNAnswerIDComboBox.SelectedValue Is Nothing Then .ContributionYNAnswerIDComboBox.SelectedValue = Nothing
        If .GreenCardYNAnswerIDComboBox.SelectedValue Is Nothing Then .FTEYNAnswerIDComboBox.SelectedValue = Nothing
        If Not .GreenCardYNAnswerIDComboBox.SelectedValue Is Nothing Then .FTEYNAnswerIDComboBox.SelectedValue = Nothing
        ' Clearing the dependent combos can raise their own SelectedValueChanged handlers, which
        ' also set dirty and refresh permissions; the calls here run after them and use the final
        ' values.
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(0)
        ' RefreshState recomputes which dependent controls are read-only, e.g. a Yes here makes
        ' GreenCardYNAnswerID_IsNotYes_And_USCitizenYNAnswerID_IsNotYes False and unlocks
        ' contribution and FTE.
        RefreshState()
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  'TextBox HouseholdDaysTextBox Events
  'TextBox HouseholdDaysTextBox TextChanged Event
  Public Sub HouseholdDaysTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If .HouseholdDaysTextBox.Value Is Nothing Then .EndDateDatePicker.Value = Nothing
        If Not .HouseholdDaysTextBox.Value Is Nothing Then .EndDateDatePicker.Value = Nothing
        If .HouseholdDaysTextBox.Value Is Nothing Then .StartDateDatePicker.Value = Nothing
        If Not .HouseholdDaysTextBox.Value Is Nothing Then .StartDateDatePicker.Value = Nothing
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(0)
        ' Example: typing 400 makes HouseholdDaysNot0OrGreaterThan364 True, so start and end dates
        ' become read-only; typing 30 makes it False and leaves them editable unless the return is
        ' final.
        RefreshState()
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  'ComboBox HouseholdYNAnswerIDComboBox Events
  'ComboBox HouseholdYNAnswerIDComboBox SelectedValueChanged Event
  Public Sub HouseholdYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If .HouseholdYNAnswerIDComboBox.SelectedValue Is Nothing Then .HouseholdDaysTextBox.Value = Nothing
        If Not .HouseholdYNAnswerIDComboBox.SelectedValue Is Nothing Then .HouseholdDaysTextBox.Value = Nothing
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(0)
        ' After this refresh, the day count is read-only unless the selected answer row has ISYES
        ' set.
        RefreshState()
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  'TextBox LastNameTextBox Events
  'TextBox LastNameTextBox TextChanged Event
  Public Sub LastNameTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(0)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  'TextBox MiddleNameTextBox Events
  'TextBox MiddleNameTextBox TextChanged Event
  Public Sub MiddleNameTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(0)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  'TextBox OtherRelationshipTextTextBox Events
  'TextBox OtherRelationshipTextTextBox TextChanged Event
  Public Sub OtherRelationshipTextTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(0)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  'DateTimePicker StartDateDatePicker Events
  'DateTimePicker StartDateDatePicker ValueChanged Event
  Public Sub StartDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(0)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  'ComboBox TaxRelationshipIDComboBox Events
  'ComboBox TaxRelationshipIDComboBox SelectedValueChanged Event
  Public Sub TaxRelationshipIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If .TaxRelationshipIDComboBox.SelectedValue Is Nothing Then .OtherRelationshipTextTextBox.Value = Nothing
        If Not .TaxRelationshipIDComboBox.SelectedValue Is Nothing Then .OtherRelationshipTextTextBox.Value = Nothing
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(0)
        RefreshState()
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  'ComboBox USCitizenYNAnswerIDComboBox Events
  'ComboBox USCitizenYNAnswerIDComboBox SelectedValueChanged Event
  Public Sub USCitizenYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If .USCitizenYNAnswerIDComboBox.SelectedValue Is Nothing Then .ContributionYNAnswerIDComboBox.SelectedValue = Nothing
        If Not .USCitizenYNAnswerIDComboBox.SelectedValue Is Nothing Then .ContributionYNAnswerIDComboBox.SelectedValue = Nothing
        If .USCitizenYNAnswerIDComboBox.SelectedValue Is Nothing Then .FTEYNAnswerIDComboBox.SelectedValue = Nothing
        If Not .USCitizenYNAnswerIDComboBox.SelectedValue Is Nothing Then .FTEYNAnswerIDComboBox.SelectedValue = Nothing
        ' Clearing the green card combo can trigger its own handler, which clears contribution and
        ' FTE again; the end result is the same.
        If .USCitizenYNAnswerIDComboBox.SelectedValue Is Nothing Then .GreenCardYNAnswerIDComboBox.SelectedValue = Nothing
        If Not .USCitizenYNAnswerIDComboBox.SelectedValue Is Nothing Then .GreenCardYNAnswerIDComboBox.SelectedValue = Nothing
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(0)
        ' After refresh, the green card combo is editable only when the citizenship row has ISNO
        ' set, because USCitizenYNAnswerID_IsNotNo is True otherwise, including when nothing is
        ' selected.
        RefreshState()
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Runs after the household days box passes validation. When HasTextChanged reports a change, it
  ''' calls ResetPrevText so later comparisons start from the accepted text.
  ''' </summary>
  Public Sub HouseholdDaysTextBox_Validated(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If .HouseholdDaysTextBox.HasTextChanged Then
          .HouseholdDaysTextBox.ResetPrevText()
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Sets the modal permission layer for the three main buttons from the dirty flag, Main_IsValid
  ''' and whether a dependent record exists. It has no Try block, so exceptions surface in the
  ''' calling handler.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
    With _cfg.Fields
      ' The dirty flag is read once here, so every decision below uses the same value even if
      ' another handler changes it later.
      Dim formIsDirty As Boolean = _cfg.DataBinder.IsDirty
      Dim formIsValid As Boolean = True
      Static prevFormIsDirty As Boolean

      If Not Main_IsValid() Then formIsValid = False

      If formIsDirty <> prevFormIsDirty Then
        prevFormIsDirty = formIsDirty
      End If

      ' Save becomes usable only when there are unsaved edits and every required field is filled;
      ' an unedited record or a missing required field leaves it Unavailable.
      If formIsDirty AndAlso formIsValid Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Full
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Unavailable
      End If

      ' A clean form restores the button's default caption; once anything is edited it reads
      ' "&Cancel", with C as the mnemonic matching the Alt+C shortcut.
      If Not formIsDirty Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Full

      ' Delete needs an existing TaxDependentID, so a record that has never been saved cannot be
      ' deleted.
      If .TaxDependentID.HasValue Then
        .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Full
      Else
        .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Unavailable
      End If
    End With
  End Sub


  ' IsValid
  Public Function Main_IsValid() As Boolean
    With _cfg.Fields
      If .TaxReturnID Is Nothing Then
        Return False
      ' Example: with a return ID but no birth date, this branch returns False without looking at
      ' the names, so Save stays Unavailable.
      ElseIf .BirthDateDatePicker.Value Is Nothing Then
        Return False
      ElseIf .FirstNameTextBox.Value Is Nothing Then
        Return False
      ElseIf .HouseholdYNAnswerIDComboBox.SelectedValue Is Nothing Then
        Return False
      ElseIf .LastNameTextBox.Value Is Nothing Then
        Return False
      ElseIf .TaxRelationshipIDComboBox.SelectedValue Is Nothing Then
        Return False
      ElseIf .USCitizenYNAnswerIDComboBox.SelectedValue Is Nothing Then
        Return False
      Else
        Return True
      End If
    End With
  End Function

  ''' <summary>
  ''' Rebuilds the state-based permission layer: it takes a snapshot, resets every managed control's
  ''' state permission, marks some ReadOnly according to the snapshot, then applies the result.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields
        ' The snapshot must be taken before the rules below, which read only _currentState and
        ' never the controls directly.
        _currentState = GetState()
        ' Resetting first clears ReadOnly left over from the previous state, so a control unlocks
        ' when its condition stops holding.
        .MainSaveButton.ControlPermissions.ResetState()
        .MainDeleteButton.ControlPermissions.ResetState()
        .BirthDateDatePicker.ControlPermissions.ResetState()
        .CompositeSocialSecurityNoTextBox.ControlPermissions.ResetState()
        .ContributionYNAnswerIDComboBox.ControlPermissions.ResetState()
        .EndDateDatePicker.ControlPermissions.ResetState()
        .FirstNameTextBox.ControlPermissions.ResetState()
        .FTEYNAnswerIDComboBox.ControlPermissions.ResetState()
        .GreenCardYNAnswerIDComboBox.ControlPermissions.ResetState()
        .HouseholdDaysTextBox.ControlPermissions.ResetState()
        .HouseholdYNAnswerIDComboBox.ControlPermissions.ResetState()
        .LastNameTextBox.ControlPermissions.ResetState()
        .MiddleNameTextBox.ControlPermissions.ResetState()
        .OtherRelationshipTextTextBox.ControlPermissions.ResetState()
        .StartDateDatePicker.ControlPermissions.ResetState()
        .TaxRelationshipIDComboBox.ControlPermissions.ResetState()
        .USCitizenYNAnswerIDComboBox.ControlPermissions.ResetState()
        ' Several rules can target one control; no rule sets any other level, so the control ends
        ' ReadOnly if any of its conditions is True, e.g. a final return locks BirthDate even
        ' without proforma data.
        If _currentState.HasProformaData Then .BirthDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.TaxReturnStatusID_IsFinal Then .BirthDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        ' The social security number is locked only for proforma data whose number is not a
        ' placeholder, so a proforma placeholder number can still be entered unless the return is
        ' final.
        If _currentState.IsProformaAndIsNotPlaceholderSocialSecurityNo Then .CompositeSocialSecurityNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.TaxReturnStatusID_IsFinal Then .CompositeSocialSecurityNoTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.GreenCardYNAnswerID_IsNotYes_And_USCitizenYNAnswerID_IsNotYes Then .ContributionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.TaxReturnStatusID_IsFinal Then .ContributionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.HouseholdDaysNot0OrGreaterThan364 Then .EndDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.TaxReturnStatusID_IsFinal Then .EndDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.HasProformaData Then .FirstNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.TaxReturnStatusID_IsFinal Then .FirstNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.GreenCardYNAnswerID_IsNotYes_And_USCitizenYNAnswerID_IsNotYes Then .FTEYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.TaxReturnStatusID_IsFinal Then .FTEYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.IsProformaAndHasPrevYearData Then .GreenCardYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.TaxReturnStatusID_IsFinal Then .GreenCardYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        ' The green card answer has three locks: proforma with prior-year data, a final return, or
        ' a citizenship answer that is not No.
        If _currentState.USCitizenYNAnswerID_IsNotNo Then .GreenCardYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.HouseholdYNAnswerID_IsNotYes Then .HouseholdDaysTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.TaxReturnStatusID_IsFinal Then .HouseholdDaysTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.TaxReturnStatusID_IsFinal Then .HouseholdYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.HasProformaData Then .LastNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.TaxReturnStatusID_IsFinal Then .LastNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.HasProformaData Then .MiddleNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.TaxReturnStatusID_IsFinal Then .MiddleNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.HasProformaData Then .OtherRelationshipTextTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        ' OtherRelationshipText is locked when proforma data exists, when the relationship is not
        ' the "other" row, or when the return is final.
        If _currentState.TaxRelationshipID_IsNotOther Then .OtherRelationshipTextTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.TaxReturnStatusID_IsFinal Then .OtherRelationshipTextTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.HouseholdDaysNot0OrGreaterThan364 Then .StartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.TaxReturnStatusID_IsFinal Then .StartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.HasProformaData Then .TaxRelationshipIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.TaxReturnStatusID_IsFinal Then .TaxRelationshipIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.IsProformaAndHasPrevYearData Then .USCitizenYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        If _currentState.TaxReturnStatusID_IsFinal Then .USCitizenYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        ' In a single-line If, statements joined by a colon all belong to the Then clause, so both
        ' Save and Delete become ReadOnly only for a final return.
        If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly : .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        ' ApplyPermissionType runs after every rule has been evaluated, so each control receives
        ' its combined result once rather than flickering through intermediate levels.
        .BirthDateDatePicker.ControlPermissions.ApplyPermissionType()
        .CompositeSocialSecurityNoTextBox.ControlPermissions.ApplyPermissionType()
        .ContributionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .EndDateDatePicker.ControlPermissions.ApplyPermissionType()
        .FirstNameTextBox.ControlPermissions.ApplyPermissionType()
        .FTEYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .GreenCardYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .HouseholdDaysTextBox.ControlPermissions.ApplyPermissionType()
        .HouseholdYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .LastNameTextBox.ControlPermissions.ApplyPermissionType()
        .MiddleNameTextBox.ControlPermissions.ApplyPermissionType()
        .OtherRelationshipTextTextBox.ControlPermissions.ApplyPermissionType()
        .StartDateDatePicker.ControlPermissions.ApplyPermissionType()
        .TaxRelationshipIDComboBox.ControlPermissions.ApplyPermissionType()
        .USCitizenYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()
      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Exposes the snapshot from the most recent RefreshState; it is not recomputed on read, so it
  ''' can lag behind field edits that did not call RefreshState.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property

  Private _currentState As State
  ''' <summary>
  ''' Builds the State from the current field values. Each combo test checks SelectedValue before
  ''' reading its data row, so a combo with nothing selected counts as "not Yes", "not Other" or
  ''' "not No" rather than failing.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      ' Worked case: green card blank and citizenship row with ISYES False give the third argument
      ' True, locking contribution and FTE; a household day count of Nothing, 0 or 365 gives the
      ' fifth argument True, locking both dates.
      Return New State(.TaxDependentID Is Nothing, .TaxDependentID IsNot Nothing, Not (.GreenCardYNAnswerIDComboBox.SelectedValue IsNot Nothing AndAlso .GreenCardYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(DAL.Silos.YNAnswer.Fields.ISYES).ExactMatch(True)) AndAlso Not (.USCitizenYNAnswerIDComboBox.SelectedValue IsNot Nothing AndAlso .USCitizenYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(DAL.Silos.YNAnswer.Fields.ISYES).ExactMatch(True)), .HasProformaData.ExactMatch(True), .HouseholdDaysTextBox.Value Is Nothing OrElse GeneralHelpers.ExactMatch(.HouseholdDaysTextBox.Value, 0) OrElse GeneralHelpers.GreaterThan(.HouseholdDaysTextBox.Value, 364), Not (.HouseholdYNAnswerIDComboBox.SelectedValue IsNot Nothing AndAlso .HouseholdYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(DAL.Silos.YNAnswer.Fields.ISYES).ExactMatch(True)), .HasProformaData.ExactMatch(True) AndAlso .HasPrevYearData.ExactMatch(True), .HasProformaData.ExactMatch(True) AndAlso .IsPlaceholderSocialSecurityNo.ExactMatch(False), Not (.TaxRelationshipIDComboBox.SelectedValue IsNot Nothing AndAlso .TaxRelationshipIDComboBox.SelectedDataRow.Field(Of Boolean)(DAL.Silos.TaxRelationship.Fields.ISOTHER).ExactMatch(True)), .TaxReturnStatusID_IsFinal.ExactMatch(True), Not (.USCitizenYNAnswerIDComboBox.SelectedValue IsNot Nothing AndAlso .USCitizenYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(DAL.Silos.YNAnswer.Fields.ISNO).ExactMatch(True)))
    End With
  End Function

  ''' <summary>
  ''' Saves only when the Save button currently has Full permission and the binder's pre-save step
  ''' succeeds. The close and reset flags then choose between closing the dialog, reloading the same
  ''' record, or resetting the screen.
  ''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
    ' Because blnHighLight is set True here, the outcomes below depend only on isSaved and the
    ' close/reset flags.
    Dim blnHighLight As Boolean = True
    With _cfg.Fields
      If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
        ' Main_Save is never called when Main_PreSave returns False, so a failed pre-save step
        ' leaves the data and screen unchanged.
        If _cfg.DataBinder.Main_PreSave Then
          Dim isSaved As Boolean = _cfg.DataBinder.Main_Save
          If isSaved And blnHighLight Then
            If _cfg.IsCloseOnSave Then
              _cfg.DialogForm.DialogResult = DialogResult.OK 'This will cause any open modals above this screen to close.
            ElseIf Not _cfg.IsResetOnSave Then
              ' Clearing IsInitialised before Refresh makes the screen load again. Copying
              ' TaxDependentID into the spawn parameters points that load at the record just
              ' saved.
              _cfg.IsInitialised = False
              _cfg.SpawnParameters.TaxDependentID = .TaxDependentID
              _cfg.Refresh()
            End If
          End If
          ' This check is separate from the branch above, so with both IsCloseOnSave and
          ' IsResetOnSave set, the dialog result is set to OK and the screen is also reset.
          If isSaved And blnHighLight AndAlso _cfg.IsResetOnSave Then
            ' Unlike the reload branch, the reset path does not copy TaxDependentID into the spawn
            ' parameters before refreshing.
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If
        End If
      End If
    End With
  End Sub

  ''' <summary>
  ''' Cancels without saving or prompting, even when the form is dirty; setting the result before
  ''' Close lets the caller see Cancel.
  ''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      _cfg.DialogForm.DialogResult = DialogResult.Cancel 'This will cause any open modals above this screen to close.
      _cfg.DialogForm.Close()
    End With
  End Sub

  ''' <summary>
  ''' Deletes only after the user answers Yes to the confirmation. The dialog result is set to OK
  ''' only when the binder reports that the delete succeeded, so on a refused or failed delete the
  ''' screen stays open.
  ''' </summary>
  Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields

      If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
        If _cfg.DataBinder.Delete Then
          _cfg.DialogForm.DialogResult = DialogResult.OK
        End If
      End If
    End With
  End Sub

End Class
End Namespace
