' Drives a modal editor for one unemployment-benefit record tied to a tax return. It reacts to
' keystrokes and field edits, decides which controls are enabled or read-only, and routes Save,
' Cancel and Delete to the data binder and dialog form reached through the shared configuration.
' Field hooks set the binder's dirty flag and call Main_RefreshControlPermissions, which combines
' dirtiness with Main_IsValid to enable Save. RefreshState takes a State snapshot from GetState
' and applies read-only rules to each input and to Save and Delete. The key handler, field hooks
' and RefreshState record exceptions on the configuration and escalate to a critical error when
' the screen is marked to abort.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security

Namespace TaxUnemploymentBenefit.Editor

  Public Class BusinessLogic

    ''' <summary>
    ''' Shared configuration that supplies the fields, data binder, dialog form and screen flags;
    ''' every method reads and writes screen state only through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Snapshot from the latest RefreshState call, exposed through CurrentState; the field hooks
    ''' that do not call RefreshState leave it unchanged.
    ''' </summary>
    Private _currentState As State
    ''' <summary>
    ''' Copy of the binder's dirty flag as of the last permission refresh; the enabling logic reads
    ''' the binder's flag directly, not this field.
    ''' </summary>
    Private _isDirty As Boolean

    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

    Public Sub New(ByVal config As Configuration)

      _cfg = config

    End Sub

#Region " Hooks to host form "

    ''' <summary>
    ''' F7 and F8 call SelectNextControl from the active control with opposite direction flags, F12
    ''' and F11 only highlight Save and Cancel, while Alt+S and Alt+C select the button and run its
    ''' click handler.
    ''' </summary>
    Public Overloads Sub KeyDown(ByVal e As KeyEventArgs)

      Try

        With _cfg
          If (e.KeyCode = Keys.F7) Then
            .SelectNextControl(CType(.Screen.ActiveControl, Control), False)
          ElseIf (e.KeyCode = Keys.F8) Then
            .SelectNextControl(CType(.Screen.ActiveControl, Control), True)

          ElseIf (e.KeyCode = Keys.F12) Then
            _cfg.Fields.MainSaveButton.Highlight()
          ElseIf e.Alt And (e.KeyCode = Keys.S) Then
            ' The click only fires when Save is currently Enabled, so the shortcut cannot select
            ' or trigger a disabled button.
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType =
            PermissionType.Enabled Then
              _cfg.Fields.MainSaveButton.Select()
              ' Passes Nothing for sender and arguments; neither click handler reads them.
              _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If

          ElseIf (e.KeyCode = Keys.F11) Then
            _cfg.Fields.MainCancelButton.Highlight()
          ElseIf e.Alt And (e.KeyCode = Keys.C) Then
            If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType =
            PermissionType.Enabled Then
              _cfg.Fields.MainCancelButton.Select()
              _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If

          End If
        End With

      Catch ex As ScreenDataException
        ' ScreenDataException carries parameter text and a user message that are forwarded to the
        ' configuration; any other exception is recorded with the exception alone.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' Runs in Finally, so it escalates after either catch and also when the abort flag was
        ' already set before this hook ran.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region " Field-level Event Hooks "

    ''' <summary>
    ''' Caches two flags from the selected tax return, whether spouse inclusion is No and whether
    ''' its status is final, for GetState to read; with no tax return both become False. It neither
    ''' marks the record dirty nor refreshes state, so the flags take effect at the next
    ''' RefreshState call.
    ''' </summary>
    Public Overloads Sub TaxReturnID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

      Try

        With _cfg.Fields

          If .TaxReturnID.HasValue Then
            .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
          Else
            .InclSpouse_IsNo = False
          End If

          If .TaxReturnID.HasValue Then
            .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
          Else
            .TaxReturnStatusID_IsFinal = False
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

    Public Overloads Sub BenefitAmtTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

      Try

        With _cfg.Fields

          ' Set the dirty flag
          _cfg.DataBinder.IsDirty = True

          ' Save becomes enabled only once the record is dirty and Main_IsValid also passes, so
          ' typing an amount before choosing the other fields leaves Save disabled.
          Main_RefreshControlPermissions(UserInteractionType.Editing)

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Any change of benefit type clears the free-text other-name field before marking the record
    ''' dirty.
    ''' </summary>
    Public Overloads Sub BenefitTypeIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

      Try

        With _cfg.Fields

          If Not .BenefitTypeIDComboBox.SelectedValue.HasValue Then

            .OtherBenefitTypeNameTextBox.Value = Nothing

          End If
          If .BenefitTypeIDComboBox.SelectedValue.HasValue Then

            .OtherBenefitTypeNameTextBox.Value = Nothing

          End If

          ' Set the dirty flag
          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.Editing)
          ' Needed here because whether the other-name box is read-only depends on the selected
          ' benefit type's row; the other field hooks only recompute button permissions.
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

    ''' <summary>
    ''' Country, currency, other-name and TSJ type hooks share one shape: mark dirty, then recompute
    ''' Save, Cancel and Delete, without touching read-only state.
    ''' </summary>
    Public Overloads Sub CountryIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

      Try

        With _cfg.Fields

          ' Set the dirty flag
          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.Editing)

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Overloads Sub CurrencyIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

      Try

        With _cfg.Fields

          ' Set the dirty flag
          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.Editing)

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Overloads Sub OtherBenefitTypeNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

      Try

        With _cfg.Fields

          ' Set the dirty flag
          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.Editing)

        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Overloads Sub TSJTypeIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

      Try

        With _cfg.Fields

          ' Set the dirty flag
          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.Editing)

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

#Region " Control state functions, validation and control enabling logic "

    ''' <summary>
    ''' Writes only ModalPermissionType on the three buttons, while RefreshState writes
    ''' StatePermissionType, so the two methods set separate properties. Neither the interaction
    ''' type nor gridName is read here. Example: dirty but no currency chosen gives Save Disabled,
    ''' Cancel Enabled with caption "&amp;Cancel", and Delete Enabled only if the record already has
    ''' an ID.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, _
           Optional ByVal gridName As String = Nothing)

      With _cfg.Fields

        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim isValid As Boolean = True
        If Not Main_IsValid() Then isValid = False

        If (isDirty <> _isDirty) Then
          _isDirty = isDirty
        End If

        ' Make sure the controls are enabled/disabled appropriately
        If isDirty AndAlso isValid Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        If Not isDirty Then
          ' When nothing has changed the Cancel button goes back to its default caption; the
          ' ampersand in the dirty caption makes C its mnemonic.
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        If .TaxUnemploymentBenefitID.HasValue Then
          .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

      End With

    End Sub

    ''' <summary>
    ''' Checks required fields in order and returns False at the first missing one: tax return,
    ''' amount, benefit type, country, currency, TSJ type. The other-name text is not required.
    ''' Example: everything set except TSJ type returns False and keeps Save disabled.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

      With _cfg.Fields

        If (Not .TaxReturnID.HasValue) Then
          Return False
        ElseIf (.BenefitAmtTextBox.Value Is Nothing) Then
          Return False
        ElseIf (Not .BenefitTypeIDComboBox.SelectedValue.HasValue) Then
          Return False
        ElseIf (Not .CountryIDComboBox.SelectedValue.HasValue) Then
          Return False
        ElseIf (Not .CurrencyIDComboBox.SelectedValue.HasValue) Then
          Return False
        ElseIf (Not .TSJTypeIDComboBox.SelectedValue.HasValue) Then
          Return False
        End If
        Return True

      End With

    End Function

#End Region

#Region " State Machine "

    Protected Function GetState() As State

      With _cfg.Fields
        ' Arguments are positional and must match the State constructor order: new record, type is
        ' not other, existing record, spouse is No, status is final. OrElse skips reading
        ' SelectedDataRow when no type is selected, which counts as not other.
        Return New State(
          Not .TaxUnemploymentBenefitID.HasValue,
          Not .BenefitTypeIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(.BenefitTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(DAL.Silos.BenefitType.Fields.ISOTHER), True),
          .TaxUnemploymentBenefitID.HasValue,
          GeneralHelpers.ExactMatch(.InclSpouse_IsNo, True),
          GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True)
        )
      End With

    End Function

    ''' <summary>
    ''' Resets every listed control's state permission first, so a read-only rule from an earlier
    ''' snapshot does not linger, e.g. switching to a type flagged as other unlocks the other-name
    ''' box. It then applies the rules and finally pushes them to the controls; Cancel is never
    ''' touched.
    ''' </summary>
    Public Sub RefreshState()

      Try

        With _cfg.Fields
          ' The snapshot is taken before any reset so every rule below reads one consistent set of
          ' values.
          _currentState = GetState()

          .MainSaveButton.ControlPermissions.ResetState()
          .MainDeleteButton.ControlPermissions.ResetState()
          .BenefitAmtTextBox.ControlPermissions.ResetState()
          .BenefitTypeIDComboBox.ControlPermissions.ResetState()
          .CountryIDComboBox.ControlPermissions.ResetState()
          .CurrencyIDComboBox.ControlPermissions.ResetState()
          .OtherBenefitTypeNameTextBox.ControlPermissions.ResetState()
          .TSJTypeIDComboBox.ControlPermissions.ResetState()

          ' Rules only ever set ReadOnly, so a control ends read-only when any of its conditions
          ' holds; a final tax return locks every input and both Save and Delete.
          If _currentState.TaxReturnStatusID_IsFinal Then
            .BenefitAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If

          If _currentState.TaxReturnStatusID_IsFinal Then
            .BenefitTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If

          If _currentState.TaxReturnStatusID_IsFinal Then
            .CountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If

          If _currentState.TaxReturnStatusID_IsFinal Then
            .CurrencyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If

          ' Also read-only when no benefit type is selected, since GetState treats that as not
          ' other.
          If _currentState.BenefitTypeID_IsNotOther Then
            .OtherBenefitTypeNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If

          If _currentState.TaxReturnStatusID_IsFinal Then
            .OtherBenefitTypeNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If

          ' TSJ type is locked when the return does not include a spouse, independent of the
          ' final-status rule below.
          If _currentState.InclSpouse_IsNo Then
            .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If

          If _currentState.TaxReturnStatusID_IsFinal Then
            .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If

          If _currentState.TaxReturnStatusID_IsFinal Then
            .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
            .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If

          ' Apply all states changed above
          .BenefitAmtTextBox.ControlPermissions.ApplyPermissionType()
          .BenefitTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .CountryIDComboBox.ControlPermissions.ApplyPermissionType()
          .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
          .OtherBenefitTypeNameTextBox.ControlPermissions.ApplyPermissionType()
          .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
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

#End Region

#Region " Main Save/Cancel/Delete button handling "

    ''' <summary>
    ''' Acts only when Save is Enabled and PreSave succeeds; if Main_Save returns False the screen
    ''' stays as it is. After a successful save, close-on-save ends the dialog with OK,
    ''' reset-on-save reinitialises a blank screen, and otherwise the screen reloads the same
    ''' record.
    ''' </summary>
    Public Overloads Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      Dim ok As Boolean = True
      With _cfg.Fields

        If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _
           _cfg.DataBinder.Main_PreSave() Then

          Dim saveStatus As Boolean = _cfg.DataBinder.Main_Save()

          ' Close the modal form and process
          If saveStatus And ok Then

            If _cfg.IsCloseOnSave Then
              ' Setting DialogResult on a form shown modally closes it and returns OK to the
              ' caller.
              _cfg.DialogForm.DialogResult = DialogResult.OK
            ElseIf Not _cfg.IsResetOnSave Then
              _cfg.IsInitialised = False
              ' Read after Main_Save, so the reload uses the ID the field holds once the record is
              ' saved.
              _cfg.SpawnParameters.TaxUnemploymentBenefitID = .TaxUnemploymentBenefitID
              _cfg.Refresh()
            End If

          End If

          If saveStatus And ok AndAlso _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If

        End If

      End With

    End Sub

    ''' <summary>
    ''' Closes unconditionally with Cancel and asks no confirmation, so unsaved edits are discarded.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

        ' Cancel and close the modal form
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
        _cfg.DialogForm.Close()

      End With

    End Sub

    Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

        ' Delete and the OK close happen only on Yes and a successful binder delete; on No or a
        ' failed delete the form stays open.
        Dim result As DialogResult = RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)
        If result = DialogResult.Yes AndAlso _cfg.DataBinder.Delete() Then
          _cfg.DialogForm.DialogResult = DialogResult.OK

        End If

      End With

    End Sub

#End Region

  End Class

End Namespace
