Imports RalnoRo.WinForms
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxPayment_USState.Editor

  ''' <summary>
  ''' Screen logic for the state tax payment editor. Each event handler catches its own failures,
  ''' records them with SetAbortAndClose, and shows the critical error from its Finally block, so an
  ''' exception never reaches the form's event loop.
  ''' </summary>
  Public Class BusinessLogic

#Region "Constructor and Properties"

    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' VB is case-insensitive, so the _currentState assigned in RefreshState is this read-only
    ''' auto-property's backing field. Callers see the state cached by the most recent RefreshState.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State

#End Region

#Region "Key Presses"

    Public Sub KeyDown(e As KeyEventArgs)
      Try
        ' Every Exit Sub below still runs the Finally block, so an abort flag set earlier by
        ' another handler is reported here too.
        With _cfg

          'Handle tabbing in a non-standard manner.
          If e.KeyCode = Keys.F7 Then
            ' F7 and F8 pass opposite directions to the same call, stepping backward or forward
            ' through the controls instead of relying on Tab.
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
            Exit Sub
          End If
          If e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
            Exit Sub
          End If

          'Main Save Button
          If e.KeyCode = Keys.F12 Then
            ' F12 and F11 only highlight their buttons. Alt+S and Alt+C perform the action.
            _cfg.Fields.MainSaveButton.Highlight()
            Exit Sub
          End If
          If e.Alt And e.KeyCode = Keys.S Then
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
              ' Moving focus to the button first lets the active editor's leave and validation
              ' events run before the save reads the fields.
              .Fields.MainSaveButton.Select()
              ' MainSaveButton_Click checks the Edit permission again, so this shortcut cannot
              ' save when the button is hidden or read-only.
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If

          'Main Cancel Button
          If e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()
            Exit Sub
          End If
          If e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          ' This checks the screen's abort flag, not just this call's exception, so an abort
          ' recorded anywhere on the screen surfaces here.
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

#End Region

#Region "Events for Main (Master) Control"

    Public Sub TaxReturnID_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          'Note that InclSpouse_IsNo has not been defined as read only because we want the screen to refresh when it changes.
          .InclSpouse_IsNo = If(.TaxReturnID Is Nothing, False, RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO))

          ' With no tax return, every flag is False and VersionNo stays Nothing, so no state rule
          ' for a final return or version 1 applies.
          .IsVersion2OrGreater = If(.TaxReturnID Is Nothing, False, RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.ISVERSION2ORGREATER))
          ' Assigning the flag does not update the label itself. This call moves the required
          ' marker on the payment type label to match the new value.
          IsVersion2OrGreater_TextChanged(sender, e)

          'Note that TaxReturnStatusID_IsFinal has not been defined as read only because we want the screen to refresh when it changes.
          .TaxReturnStatusID_IsFinal = If(.TaxReturnID Is Nothing, False, RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL))

          'Note that the version number has been implemented as a null-able integer so that we can easily determine whether it has been set yet.
          .VersionNo = If(.TaxReturnID Is Nothing, CType(Nothing, Integer?), RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO))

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

#End Region

#Region "Events for Main (Master) Controls"

    Public Sub PaymentBasisTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          'Set Dirty Flag to true.
          _cfg.DataBinder.IsDirty = True

          'Refresh screen permissions.
          Main_RefreshControlPermissions(Nothing)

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

    Public Sub TaxAmtTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          'Set Dirty Flag to true.
          _cfg.DataBinder.IsDirty = True

          'Refresh screen permissions.
          Main_RefreshControlPermissions(Nothing)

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

    Public Sub TaxDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          'Set Dirty Flag to true.
          _cfg.DataBinder.IsDirty = True

          'Refresh screen permissions.
          Main_RefreshControlPermissions(Nothing)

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

    Public Sub TaxPaymentTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          'Used to automatically set reverse
          If .TaxPaymentTypeIDComboBox.SelectedValue Is Nothing Then
            .PaymentBasisTypeIDComboBox.SelectedValue = Nothing
          End If
          If .TaxPaymentTypeIDComboBox.SelectedValue IsNot Nothing Then
            .PaymentBasisTypeIDComboBox.SelectedValue = Nothing
          End If

          'Note that TaxPaymentTypeID_IsPayment has not been defined as read only because we want the screen to refresh when it changes.
          .TaxPaymentTypeID_IsPayment = If(.TaxPaymentTypeIDComboBox.SelectedValue Is Nothing, False, RENNONOR.DataLayer.TaxPaymentType.Get(.TaxPaymentTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(DAL.Silos.TaxPaymentType.Fields.ISPAYMENT))
          ' Updates the required marker on the payment basis label now that the payment flag has
          ' changed.
          TaxPaymentTypeID_IsPayment_TextChanged(sender, e)

          'Set Dirty Flag to true.
          _cfg.DataBinder.IsDirty = True

          'Refresh screen permissions.
          Main_RefreshControlPermissions(Nothing)

          'Refresh State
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

    Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          'Set Dirty Flag to true.
          _cfg.DataBinder.IsDirty = True

          'Refresh screen permissions.
          Main_RefreshControlPermissions(Nothing)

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

    Public Sub USStateIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields

          'Set Dirty Flag to true.
          _cfg.DataBinder.IsDirty = True

          'Refresh screen permissions.
          Main_RefreshControlPermissions(Nothing)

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

#End Region

#Region "Events for Main (Master) Labels"
    Public Sub IsVersion2OrGreater_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If .IsVersion2OrGreater = True Then
            .TaxPaymentTypeIDComboBox_Label.Caption = "Payment or Refund?: *"
          Else
            .TaxPaymentTypeIDComboBox_Label.Caption = "Payment or Refund?: "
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
    Public Sub TaxPaymentTypeID_IsPayment_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If .TaxPaymentTypeID_IsPayment = True Then
            .PaymentBasisTypeIDComboBox_Label.Caption = "Reason for Payment: *"
          Else
            .PaymentBasisTypeIDComboBox_Label.Caption = "Reason for Payment: "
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

#End Region

#Region "Methods for the screen"

    Private _dirtyFlag As Boolean  'This is used to support the buttons being disabled and resets when pages are refreshed.

    'Refresh control permissions for the screen and any subscreens.
    Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)
      With _cfg.Fields

        'Get the current states of the Dirty Flag and Validity Flag.
        Dim dirtyFlag As Boolean = _cfg.DataBinder.IsDirty
        Dim validity As Boolean = True
        If Main_IsValid() = False Then
          validity = False
        End If

        'If the Dirty Flag has changed then refresh the subscreens (if they have been opened).
        If dirtyFlag <> Me._dirtyFlag Then

          'Set current value for the Dirty Flag.
          Me._dirtyFlag = dirtyFlag

        End If

        'Set permissions for the Main (Master) Control buttons.
        If dirtyFlag = True AndAlso validity <> False Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.NoVisibility
        End If
        If dirtyFlag = False Then
          .MainCancelButton.ResetCaption()
        Else
          ' The ampersand makes C the access key, matching the Alt+C shortcut.
          .MainCancelButton.Caption = "&Cancel"
        End If
        .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
        ' Delete needs a stored record, so it stays hidden until TaxPaymentID exists.
        If Not (.TaxPaymentID Is Nothing) Then
          .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
        Else
          .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.NoVisibility
        End If

      End With
    End Sub

    'Checks form validity before enabling the buttons.
    Public Function Main_IsValid() As Boolean
      With _cfg.Fields

        'Check if the control is empty.
        If .TaxReturnID Is Nothing Then
          Return False
        End If

        'Check the value of the ComboBox: Note this check is only required for payments.
        If .TaxPaymentTypeID_IsPayment = True OrElse .TaxPaymentTypeID_IsPayment Is Nothing Then
          If .PaymentBasisTypeIDComboBox.SelectedValue Is Nothing AndAlso .TaxPaymentTypeID_IsPayment IsNot Nothing Then
            Return False
          End If
        End If

        'Check if the control is empty.
        If .TaxAmtTextBox.Value Is Nothing Then
          Return False
        End If

        'Check if the control is empty.
        If .TaxDateDatePicker.Value Is Nothing Then
          Return False
        End If

        'Check the value of the ComboBox: Note this check is only required for version 2 or greater.
        If .IsVersion2OrGreater = True OrElse .IsVersion2OrGreater Is Nothing Then
          If .TaxPaymentTypeIDComboBox.SelectedValue Is Nothing AndAlso .IsVersion2OrGreater IsNot Nothing Then
            Return False
          End If
        End If

        'Check if the control is empty.
        If .TSJTypeIDComboBox.SelectedValue Is Nothing Then
          Return False
        End If

        'Check if the control is empty.
        If .USStateIDComboBox.SelectedValue Is Nothing Then
          Return False
        End If

        Return True
      End With
    End Function

    Protected Function GetState() As State

      Dim isAdd As Boolean
      Dim isEdit As Boolean
      Dim isInclSpouseNo As Boolean
      Dim isNotPayment As Boolean
      Dim isReturnFinal As Boolean
      Dim isVersion1 As Boolean
      With _cfg.Fields
        isAdd = .TaxPaymentID Is Nothing
        isEdit = .TaxPaymentID IsNot Nothing
        isInclSpouseNo = Common.Helpers.GeneralHelpers.ExactMatch(.InclSpouse_IsNo, True)
        ' This reads ISPAYMENT from the selected combo row, not from the cached
        ' TaxPaymentTypeID_IsPayment. An empty selection, or a flag that is not exactly True,
        ' counts as not a payment.
        isNotPayment = .TaxPaymentTypeIDComboBox.SelectedValue Is Nothing OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(.TaxPaymentTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.TaxPaymentType.Fields.ISPAYMENT), True)
        isReturnFinal = Common.Helpers.GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True)
        ' ExactMatch means a VersionNo of Nothing gives False, so a return whose version is not
        ' yet set is not locked as version 1.
        isVersion1 = Common.Helpers.GeneralHelpers.ExactMatch(.VersionNo, 1)
      End With

      ' The argument order must match the State constructor's parameter order, because all six
      ' values are Booleans and a swap would still compile.
      Return New State(isAdd, isEdit, isInclSpouseNo, isNotPayment, isReturnFinal, isVersion1)
    End Function

    Public Sub RefreshState()
      Try
        With _cfg.Fields

          'Get current state and cache it.
          _currentState = GetState()

          'Reset control permission states.
          .MainSaveButton.ControlPermissions.ResetState()
          .MainDeleteButton.ControlPermissions.ResetState()
          .PaymentBasisTypeIDComboBox.ControlPermissions.ResetState()
          .TaxAmtTextBox.ControlPermissions.ResetState()
          .TaxDateDatePicker.ControlPermissions.ResetState()
          .TaxPaymentTypeIDComboBox.ControlPermissions.ResetState()
          .TSJTypeIDComboBox.ControlPermissions.ResetState()
          .USStateIDComboBox.ControlPermissions.ResetState()

          'Apply state permissions based on configured rules.
          If _currentState.Edit Then
            .PaymentBasisTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If
          If _currentState.TaxPaymentTypeID_IsNotPayment Then
            .PaymentBasisTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If
          If _currentState.TaxReturnStatusID_IsFinal Then
            .PaymentBasisTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If
          If _currentState.VersionNoEquals1 Then
            .PaymentBasisTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If
          If _currentState.TaxReturnStatusID_IsFinal Then
            .TaxAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If
          If _currentState.TaxReturnStatusID_IsFinal Then
            .TaxDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If
          If _currentState.Edit Then
            .TaxPaymentTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If
          If _currentState.TaxReturnStatusID_IsFinal Then
            .TaxPaymentTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If
          If _currentState.VersionNoEquals1 Then
            .TaxPaymentTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If
          If _currentState.Edit Then
            .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If
          If _currentState.InclSpouse_IsNo Then
            .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If
          If _currentState.TaxReturnStatusID_IsFinal Then
            .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If
          If _currentState.VersionNoEquals1 Then
            .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If
          If _currentState.Edit Then
            .USStateIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If
          If _currentState.TaxReturnStatusID_IsFinal Then
            .USStateIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If

          If _currentState.TaxReturnStatusID_IsFinal Then
            .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
            .MainDeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.View
          End If

          'Apply permission types to each control.
          .PaymentBasisTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .TaxAmtTextBox.ControlPermissions.ApplyPermissionType()
          .TaxDateDatePicker.ControlPermissions.ApplyPermissionType()
          .TaxPaymentTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .USStateIDComboBox.ControlPermissions.ApplyPermissionType()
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

#End Region

#Region "Actions for the screen"

    'The save button has been clicked on the screen.
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      Dim dataSaved As Boolean = True
      With _cfg.Fields

        'Validate Permissions
        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Edit Then
          Return
        End If

        'Do any presave processing before validate.
        If _cfg.DataBinder.Main_PreSave() = False Then
          Return
        End If

        'Save data from the form in the datastore.
        Dim recordSaved As Boolean = _cfg.DataBinder.Main_Save()

        'Process the post save requirements.
        If recordSaved And dataSaved Then

          'Closes screen if we are configured to close on save.
          If _cfg.IsCloseOnSave = True Then
            ' Setting DialogResult on a modal form closes it, and the caller receives OK.
            _cfg.DialogForm.DialogResult = DialogResult.OK

          'The screen is staying open and so if we are not configured to reset on save then we just need to refresh it from the database.
          ElseIf _cfg.IsResetOnSave = False Then
            _cfg.IsInitialised = False
            ' Handing the saved record's ID to the refresh reloads that record, so a newly added
            ' payment reopens as an existing one with Delete available.
            _cfg.SpawnParameters.TaxPaymentID = .TaxPaymentID
            _cfg.Refresh()
          End If

        End If

        'If we are configured to reset on save then we just need to refresh the screen.
        If recordSaved And dataSaved Then
          ' This block is separate from the one above, so a reset refresh runs whenever
          ' IsResetOnSave is True, even if close-on-save was also applied.
          If _cfg.IsResetOnSave = True Then

            'Refresh screen.
            _cfg.IsInitialised = False
            _cfg.Refresh()

          End If
        End If

      End With
    End Sub

    'The cancel button has been clicked on the screen.
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields

        'If the screen was opened in ADD or EDIT mode then return DialogResult to Cancel.
        _cfg.DialogForm.DialogResult = DialogResult.Cancel

        'Close the screen.
        _cfg.DialogForm.Close()

      End With
    End Sub

    'The delete button has been clicked on the screen.
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields

        'Note that we don't need to do any security checks so long as the delete button is only visible when DELETE access has been granted.
        If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
          If _cfg.DataBinder.Delete = True Then
            ' The dialog closes with OK only when the delete succeeds. If it fails, the screen
            ' stays open.
            _cfg.DialogForm.DialogResult = DialogResult.OK
          End If
        End If
      End With
    End Sub

#End Region

  End Class

End Namespace
