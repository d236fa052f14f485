Imports Telrarel.Common.Entities
Imports Telrarel.Common.Helpers
Imports Telrarel.Main.Common.TypeMapper
Imports Telrarel.Common.Structures
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Common
Imports RalnoRo.WinForms.Security
Namespace ProjectQuality.Editor

Public Class BusinessLogic

  Private ReadOnly _cfg As Configuration
  Private _currentState As State
 
  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property
  
    Public Sub New(config As Configuration)
      _cfg = config

    End Sub

  ''' <summary>
  ''' Screen shortcuts: F7 and F8 move focus back and forward, F12 and F11 only highlight Save and
  ''' Cancel, and Alt+S and Alt+C press them. Each branch exits, so one key press triggers at most
  ''' one action.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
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

        ' Comparison binds tighter than And, so this reads as Alt held and the key being S.
        If e.Alt And e.KeyCode = Keys.S Then
          ' The shortcut obeys the same permission as the button, so Alt+S does nothing while Save
          ' is hidden or read-only.
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.MainSaveButton.Select()
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        End If

        If e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()
          Exit Sub
        End If

        If e.Alt And e.KeyCode = Keys.C Then
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        End If

      End With

      
    Catch edx As ScreenDataException
      _cfg.SetAbortAndClose(edx, edx.Message, edx.ParameterText, edx.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' Runs whether or not an exception was caught here, so an abort flag already set elsewhere
      ' also ends the screen.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
    
  End Sub


''' <summary>
''' Field event handler. Is hooked up to <see cref="Fields.AssessmentNotesTextBox"/>.TextChanged event. 
''' </summary>
  Public Sub AssessmentNotesTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        ' Any edit marks the record dirty and refreshes the buttons, which is what makes Save
        ' appear.
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Unknown)
      End With
      
    Catch edx As ScreenDataException
      _cfg.SetAbortAndClose(edx, edx.Message, edx.ParameterText, edx.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

''' <summary>
''' Field event handler. Is hooked up to <see cref="Fields.CommsQualityRatingIDComboBox"/>.SelectedValueChanged event. 
''' </summary>
  Public Sub CommsQualityRatingIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Unknown)
      End With
      
    Catch edx As ScreenDataException
      _cfg.SetAbortAndClose(edx, edx.Message, edx.ParameterText, edx.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

''' <summary>
''' Field event handler. Is hooked up to <see cref="Fields.PaperQualityRatingIDComboBox"/>.SelectedValueChanged event. 
''' </summary>
  Public Sub PaperQualityRatingIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Unknown)
      End With
      
    Catch edx As ScreenDataException
      _cfg.SetAbortAndClose(edx, edx.Message, edx.ParameterText, edx.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

''' <summary>
''' Field event handler. Is hooked up to <see cref="Fields.WorkQualityRatingIDComboBox"/>.SelectedValueChanged event. 
''' </summary>
  Public Sub WorkQualityRatingIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Unknown)
      End With
      
    Catch edx As ScreenDataException
      _cfg.SetAbortAndClose(edx, edx.Message, edx.ParameterText, edx.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

''' <summary>
''' Screen Permissions Refactor:
''' Common child inheritable code, which can be called from anywhere, to ensure that the control
''' permissions are pushed down.
''' (Main and SubForms).
''' </summary>
  Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
    
    With _cfg.Fields
      Dim currentIsDirty = _cfg.DataBinder.IsDirty
      'Init the ModalState memory
      Static lastIsDirty As Boolean
      'The arbitary IsDirty logic
      Dim isDirtyTest As Boolean = True
      If currentIsDirty <> lastIsDirty Then
        'Store the new State, we only really need to fire the code on a change.
        lastIsDirty = currentIsDirty
      End If
      ' Save is shown only while there are unsaved changes. A clean screen hides it rather than
      ' disabling it.
      If currentIsDirty AndAlso isDirtyTest Then
         .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
      End If


      'Cancel must morph dependant upon the current dirty status.
      If Not currentIsDirty Then
        ' Changing the caption to "&Cancel" while dirty keeps its Alt+C mnemonic. When clean, the
        ' button's default caption is restored.
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      ' Cancel stays enabled in both states, so the user can always leave the screen.
      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
               
    End With
  End Sub


  Protected Function GetState() As State

    With _cfg.Fields

      ' A missing ProjectQualityID means a record not yet saved. The two flags go through
      ' ExactMatch against True instead of being read directly.
      Return New State(Not .ProjectQualityID.HasValue _
                       , GeneralHelpers.ExactMatch(.CanNotEditProjectQuality, True) _
                       , .ProjectQualityID.HasValue _
                       , GeneralHelpers.ExactMatch(.IsProjectComplete, True) _
                       )
    End With


  End Function


'''<summary>
'''There are 4 referential levels of state requiring permission setting in this method:
''' 1 - Screens common permissions .... SaveButton (it's caption etc),  
''' 2 - Field specific local state .... Readonly
''' 3 - User interaction refreshes which rely on knowledge shared across the view to set local state
'''      which are triggered in custom code (grids, dropdowns etc) .... GridControl.EditMode,
'''      not currently used in Editor screens.
'''      Point #3 is where CRUD can also be set. eg NEW, EDIT, VIEW 
''' 4 - Common but exclusive state (which affects more than one field in parallel exclusively) for
'''     states are initiated by fields, grids etc and are further promoted down the state chain).
'''     These fields may be grouped by either view (screen), transactional functionality or semantically
'''     grouping (relating to the actual data).
'''     Referential levels of state are applied in a strict order of fields for each but with screen
'''     or grid scope respectively where the State passed in each case is a scope limited set eg screen or grid only.
'''     End of chain tasks, which set control specific state rather than DEFAULT state used for assignments of control
'''     permissions and provides a framework allowing for more complex permission setting by permitting multiple permission
'''     types, where the GRANDs as hidden, shown but disabled, enabled. Any Grand passing a Disabled is sufficient to set
'''     the overall state of the control.
''' </summary>
''' <remarks></remarks>
  Public Sub RefreshState()
    Try
            
      With _cfg.Fields
      
        ' State is rebuilt from the current fields on every refresh, so changes to the flags take
        ' effect on the next call.
        _currentState = GetState()

        'Resets consolidated state permission settings.
        .MainSaveButton.ControlPermissions.ResetState()
        ' Permissions must be reset before the state flags are applied. Otherwise a ReadOnly from
        ' an earlier refresh would remain after its flag clears.
        .AssessmentNotesTextBox.ControlPermissions.ResetState()
        .CommsQualityRatingIDComboBox.ControlPermissions.ResetState()
        .PaperQualityRatingIDComboBox.ControlPermissions.ResetState()
        .WorkQualityRatingIDComboBox.ControlPermissions.ResetState()

        'State Data (see State.vb).
        If _currentState.CanNotEditProjectQuality Then
          ' Either flag on its own makes a field read-only. Setting the same value twice does no
          ' harm.
          .AssessmentNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsProjectComplete Then
          .AssessmentNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.CanNotEditProjectQuality Then
          .CommsQualityRatingIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsProjectComplete Then
          .CommsQualityRatingIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.CanNotEditProjectQuality Then
          .PaperQualityRatingIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsProjectComplete Then
          .PaperQualityRatingIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.CanNotEditProjectQuality Then
          .WorkQualityRatingIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsProjectComplete Then
          .WorkQualityRatingIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
                       
        ' Only CanNotEditProjectQuality locks Save. A complete project still leaves Save governed
        ' by the dirty-state logic.
        If _currentState.CanNotEditProjectQuality Then
          .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If


        'This statement tells the control current permmisions to now apply all subset Grant permissions to the
        'Effective, to be used for security.
        .AssessmentNotesTextBox.ControlPermissions.ApplyPermissionType()
        .CommsQualityRatingIDComboBox.ControlPermissions.ApplyPermissionType()
        .PaperQualityRatingIDComboBox.ControlPermissions.ApplyPermissionType()
        .WorkQualityRatingIDComboBox.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

      End With

    Catch edx As ScreenDataException
      _cfg.SetAbortAndClose(edx, edx.Message, edx.ParameterText, edx.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub


''' <summary>
''' Field event handler. Is hooked up to <see cref="Fields.MainSaveButton"/>.Click event. 
''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
       
    Dim RefreshTheScreen As Boolean = True
    
    With _cfg.Fields

      ' Checked again here because Alt+S calls this handler directly, with no sender.
      If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
        
        ' If Main_PreSave fails, nothing is saved and the screen stays as it is.
        If _cfg.DataBinder.Main_PreSave() Then
          
          'Control the refresh so that it occurs only if the screen is open.
          Dim isSaved As Boolean = _cfg.DataBinder.Main_Save()

          If isSaved And RefreshTheScreen Then
            If _cfg.IsCloseOnSave Then
              ' Setting DialogResult on a modal form closes it with OK, so no refresh follows.
              _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
            Else
              If Not _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                ' The current ID is copied into the spawn parameters before reinitialising, so the
                ' refresh reloads this same record.
                _cfg.SpawnParameters.ProjectQualityID = .ProjectQualityID
                _cfg.Refresh()
              End If
            End If
          End If

          ' A reset refresh carries no ID forward. This also runs when IsCloseOnSave is set, after
          ' DialogResult has been set to OK.
          If isSaved And RefreshTheScreen AndAlso _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If
        
        End If

      End If
    End With

  End Sub

''' <summary>
''' Field event handler. Is hooked up to <see cref="Fields.MainCancelButton"/>.Click event. 
''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      ' Closes with Cancel without asking, even if there are unsaved changes.
      _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
      _cfg.DialogForm.Close()
    End With
  End Sub

End Class


End Namespace
