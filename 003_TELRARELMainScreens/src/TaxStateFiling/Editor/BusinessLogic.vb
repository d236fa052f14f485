' Drives the state-filing editor screen: keyboard shortcuts, field change handlers, the Save,
' Cancel and Delete buttons, and the rules that enable or disable controls. Changing the tax
' return reloads two flags from its record, and combo changes mark the binder dirty. Both paths
' feed Main_RefreshControlPermissions, which enables Save only when the screen is dirty and valid.
' RefreshState separately builds a State snapshot from the fields and uses it to disable the
' combos and buttons. Each event handler routes failures into the configuration's abort flag and
' then escalates to the main form, so errors close the screen instead of propagating.
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Main.Screens.shared

Namespace TaxStateFiling.Editor
Public Class BusinessLogic
  ''' <summary>
  ''' Shared screen configuration; all fields, the data binder, the dialog form and the abort flags
  ''' are reached through it.
  ''' </summary>
  ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Last snapshot built by RefreshState, exposed read-only to the assembly through CurrentState.
  ''' </summary>
  Dim _currentState As State
  Friend ReadOnly Property CurrentState() As State
    Get
      Return _currentState
    End Get
  End Property	
  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub
  ''' <summary>
  ''' Maps screen-level keys to actions, and each branch exits after handling, so one key press
  ''' triggers at most one action. F7 and F8 move focus in opposite directions, F12 and F11 only
  ''' highlight Save and Cancel, while Alt+S and Alt+C actually run the click handlers.
  ''' </summary>
  Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs) 
    Try
      With _cfg
        If e.KeyCode = Keys.F7 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          Exit Sub
        End If
        If e.KeyCode = Keys.F8 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          Exit Sub
        End If
        If e.KeyCode = Keys.F12 Then
          _cfg.Fields.MainSaveButton.Highlight()
          Exit Sub
        End If
        ' And binds after the equality, so this reads as Alt held and the key being S. The handler
        ' runs only when the button is currently enabled, so the shortcut cannot bypass the
        ' permission rules set in Main_RefreshControlPermissions and RefreshState.
        If e.Alt And e.KeyCode = Keys.S Then
          If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
            _cfg.Fields.MainSaveButton.Select()
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        End If
        If e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()
          Exit Sub
        End If
        If e.Alt And e.KeyCode = Keys.C Then
          If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
            _cfg.Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        End If
      End With
    Catch ex As ScreenDataException
      ' Screen data errors carry user-facing text and parameters into the abort record; generic
      ' exceptions below pass Nothing for those.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxStateFiling\TaxStateFiling.Editor\BusinessLogic.vb", "KeyDown")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxStateFiling\TaxStateFiling.Editor\BusinessLogic.vb", "KeyDown")
    Finally
      ' Runs whether or not an exception occurred, so any abort flagged on the configuration
      ' escalates to the main form's critical-error handling.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
#Region "Event Delegates"
  '****************************************************************
  Public Sub TaxReturnID_TextChanged(sender As System.Object, e As System.EventArgs)		
    Try	
      With _cfg.Fields
        ' Both flags come from the selected tax return record and are reset to False when no
        ' return is chosen, so clearing the return also clears the flags loaded for the previous
        ' one.
        If .TaxReturnID.HasValue Then
          .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get( .TaxReturnID).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
        Else
          .InclSpouse_IsNo = False
        End If
        If .TaxReturnID.HasValue Then
          .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get( .TaxReturnID).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
        Else
          .TaxReturnStatusID_IsFinal = False
        End If
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxStateFiling\TaxStateFiling.Editor\BusinessLogic.vb", "TaxReturnID_TextChanged")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxStateFiling\TaxStateFiling.Editor\BusinessLogic.vb", "TaxReturnID_TextChanged")
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
      End With
      ' Any combo change counts as an edit; marking the binder dirty before refreshing lets Save
      ' become enabled once Main_IsValid also passes.
      _cfg.DataBinder.IsDirty = True
      Me.Main_RefreshControlPermissions(UserInteractionType.Other)
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxStateFiling\TaxStateFiling.Editor\BusinessLogic.vb", "TSJTypeIDComboBox_SelectedValueChanged")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxStateFiling\TaxStateFiling.Editor\BusinessLogic.vb", "TSJTypeIDComboBox_SelectedValueChanged")
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub	
  '****************************************************************
  Public Sub USStateIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
    Try
      With _cfg.Fields
      End With
      _cfg.DataBinder.IsDirty = True
      Me.Main_RefreshControlPermissions(UserInteractionType.Other)
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxStateFiling\TaxStateFiling.Editor\BusinessLogic.vb", "USStateIDComboBox_SelectedValueChanged")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxStateFiling\TaxStateFiling.Editor\BusinessLogic.vb", "USStateIDComboBox_SelectedValueChanged")
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub	
#End Region
#Region "Main | Button Save | Permission"
  '****************************************************************
  Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)
    Static _WasIsDirty As Boolean
    With _cfg.Fields
      Dim mIsDirty As Boolean = _cfg.DataBinder.IsDirty
      Dim mIsValid As Boolean = True
      If Not Me.Main_IsValid Then
        mIsValid = False
      End If
      If mIsDirty <> _WasIsDirty Then
        _WasIsDirty = mIsDirty
      End If
      ' Save needs both conditions: for example, a dirty screen with no US state selected makes
      ' Main_IsValid False, so Save stays Inactive until the user picks one.
      If mIsDirty AndAlso mIsValid Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Inactive
      End If
      ' The "&Cancel" caption underlines C as the mnemonic matching the Alt+C shortcut in KeyDown;
      ' when the screen is clean, the button's default caption is restored.
      If Not mIsDirty Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
      ' Delete is offered only for an already stored filing, that is, one that has a
      ' TaxStateFilingID.
      If .TaxStateFilingID.HasValue Then
        .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
      Else
        .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Inactive
      End If
    End With
  End Sub
  '****************************************************************
  Public Function Main_IsValid() As Boolean
    ' Valid only when TaxReturnID and both combo selections have values; the first missing one
    ' returns False.
    With _cfg.Fields
      If Not .TaxReturnID.HasValue Then
        Return False
      End If
      If Not .TSJTypeIDComboBox.SelectedValue.HasValue Then
        Return False
      End If
      If Not .USStateIDComboBox.SelectedValue.HasValue Then
        Return False
      End If
      Return True
    End With
  End Function
#End Region
#Region "Edit Permission"
  '****************************************************************
  Protected Function GetState() As State
    With _cfg.Fields
      ' The first two arguments are opposites taken from whether TaxStateFilingID has a value; the
      ' two flags loaded by TaxReturnID_TextChanged are passed through ExactMatch against True.
      Dim _state As New State(Not .TaxStateFilingID.HasValue, .TaxStateFilingID.HasValue, GeneralHelpers.ExactMatch(.InclSpouse_IsNo, True), GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))
      Return _state
    End With
  End Function
  '****************************************************************
  Public Sub RefreshState()
    Try
      With _cfg.Fields
        ' Resets come first so permissions from an earlier state do not linger; each later
        ' condition can only disable, and overlapping conditions simply set Disabled again.
        _currentState = Me.GetState
        .MainSaveButton.ControlPermissions.ResetState()
        .MainDeleteButton.ControlPermissions.ResetState()
        .TSJTypeIDComboBox.ControlPermissions.ResetState()
        .USStateIDComboBox.ControlPermissions.ResetState()
        If _currentState.Edit Then
          .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
        End If
        If _currentState.InclSpouse_IsNo Then
          .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
        End If
        If _currentState.TaxReturnStatusID_IsFinal Then
          .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
        End If
        If _currentState.Edit Then
          .USStateIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
        End If
        If _currentState.TaxReturnStatusID_IsFinal Then
          .USStateIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
        End If
        ' The final status is the only condition that touches Save and Delete; for example, with
        ' Edit set but the return not final, both combos are disabled while Save and Delete keep
        ' their reset state values.
        If _currentState.TaxReturnStatusID_IsFinal Then
          .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
          .MainDeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
        End If
        ' Nothing takes effect on the controls until these Apply calls, so every state assignment
        ' above must happen before them.
        .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .USStateIDComboBox.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxStateFiling\TaxStateFiling.Editor\BusinessLogic.vb", "RefreshState")
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxStateFiling\TaxStateFiling.Editor\BusinessLogic.vb", "RefreshState")
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
#End Region
#Region "Main | Button Save"
  '****************************************************************
  Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    ' Never changed, so the two checks below depend only on the save result and the configuration
    ' flags.
    Dim mCloseDialog As Boolean = True
    With _cfg.Fields
      If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
        ' Main_Save runs only if the pre-save step succeeds; a False from either step leaves the
        ' dialog open with no reload.
        If _cfg.DataBinder.Main_PreSave Then
          Dim mSaveResult As Boolean = _cfg.DataBinder.Main_Save()
          If mSaveResult And mCloseDialog Then
            If _cfg.IsCloseOnSave Then
              _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
            Else
              ' Without close-on-save or reset-on-save, the screen reinitialises after passing the
              ' saved record's TaxStateFilingID back as a spawn parameter, so the reload targets
              ' that record.
              If Not _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.SpawnParameters.TaxStateFilingID = .TaxStateFilingID
                _cfg.Refresh()
              End If
            End If
          End If
          ' Reset-on-save reinitialises without setting an ID; this check is independent of
          ' IsCloseOnSave, so both actions run if both flags are set.
          If mSaveResult And mCloseDialog Then
            If _cfg.IsResetOnSave Then
              _cfg.IsInitialised = False
              _cfg.Refresh()
            End If
          End If
        End If
      End If
    End With
  End Sub
#End Region
#Region "Main | Button Cancel"
  '****************************************************************
  Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    With _cfg.Fields
      ' DialogResult is set before Close so the caller sees Cancel.
      _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
      _cfg.DialogForm.Close()
    End With
  End Sub
#End Region
#Region "Main | Button Delete"
  '****************************************************************
  Public Sub DeleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    With _cfg.Fields
      ' Deletion proceeds only on an explicit Yes, and the dialog result becomes OK only if the
      ' binder reports success; otherwise the editor stays open.
      If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = System.Windows.Forms.DialogResult.Yes Then
        If _cfg.DataBinder.Delete Then
          _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
      End If
    End With
  End Sub
#End Region
End Class
End Namespace
