' Drives the editor screen for a tax return's non-US employer pension answers by turning keyboard
' shortcuts and field changes into dirty-flag updates, permission refreshes and save or cancel
' actions. Each field handler marks the shared DataBinder dirty and calls
' Main_RefreshControlPermissions, which shows or hides Save and relabels Cancel. The combo
' handlers then also call RefreshState. RefreshState takes a snapshot of the business-rule flags
' through GetState, resets each control's permissions, locks controls for each true flag and
' applies the result. All shared state lives in the Configuration given to the constructor, and
' handlers send failures to its abort-and-close path.
Option Explicit On
Option Infer Off
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Structures


Namespace TaxReturn_NonUSEmployerPension.Editor

   Public Class BusinessLogic

      ''' <summary>
      ''' Holds the fields, data binder, dialog form and abort flags that every method here reads or
      ''' writes, and is set once in the constructor.
      ''' </summary>
      Private ReadOnly _cfg As Configuration

      ''' <summary>
      ''' Snapshot from the last RefreshState; it stays Nothing until RefreshState first runs, so
      ''' CurrentState returns Nothing before then.
      ''' </summary>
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
      ''' Maps function keys and Alt shortcuts to screen actions. Select Case True takes the first
      ''' case whose condition holds, so the checks run in the order written. Alt+S and Alt+C act
      ''' only when the matching button is currently Editable, and then call the click handler
      ''' directly with Nothing arguments.
      ''' </summary>
      Public Sub KeyDown(e As KeyEventArgs)

         Try
            With _cfg
               Select Case True
                  Case e.KeyCode = 118
                     _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)   'F7
                  Case e.KeyCode = 119
                     _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)   'F8
                  ' 123 is Keys.F12, which only highlights the Save button and does not save.
                  Case e.KeyCode = 123
                     _cfg.Fields.MainSaveButton.Highlight()
                  ' And is evaluated after the equality test, so this reads as Alt held together
                  ' with key S. The save handler has no error handling of its own, so any failure
                  ' it raises is caught by this method's catch blocks.
                  Case e.Alt And e.KeyCode = Keys.S
                     If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                        _cfg.Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                     End If
                  ' 122 is Keys.F11, which only highlights the Cancel button.
                  Case e.KeyCode = 122
                     _cfg.Fields.MainCancelButton.Highlight()
                  Case e.Alt And e.KeyCode = Keys.C
                     If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                        _cfg.Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                     End If
               End Select
            End With

         Catch ex As ScreenDataException
            ' A screen data error passes its own parameter text and user-facing message to the
            ' abort routine, while any other exception is reported with the exception alone.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
         Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
         Finally
            ' Runs whether or not an exception occurred, so a screen already flagged to abort is
            ' also raised as a critical error here.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
         End Try
      End Sub


      ''' <summary>
      ''' The notes are cleared whether or not the contribution type now has a value, so notes never
      ''' survive a change of contribution type; both checks below end the same way.
      ''' </summary>
      Public Sub NonUSEmployerPensionContributionTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

         Try
            With _cfg.Fields

               If Not .NonUSEmployerPensionContributionTypeIDComboBox.SelectedValue.HasValue Then
                  .NonUSEmployerPensionNotesTextBox.Value = Nothing
               End If

               If .NonUSEmployerPensionContributionTypeIDComboBox.SelectedValue.HasValue Then
                  .NonUSEmployerPensionNotesTextBox.Value = Nothing
               End If

               ' IsDirty must be set before the permission refresh, because
               ' Main_RefreshControlPermissions reads it to decide whether Save is shown.
               ' RefreshState then checks the notes lock again against the new contribution type.
               _cfg.DataBinder.IsDirty = True
               Main_RefreshControlPermissions(UserInteractionType.NoSpecifiedGrid)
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
      ''' Typing in the notes only marks the record dirty and refreshes Save and Cancel. It does not
      ''' call RefreshState, because the notes feed none of the state flags.
      ''' </summary>
      Public Sub NonUSEmployerPensionNotesTextBox_TextChanged(sender As Object, e As EventArgs)

         Try
            With _cfg.Fields
               _cfg.DataBinder.IsDirty = True
               Main_RefreshControlPermissions(UserInteractionType.NoSpecifiedGrid)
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
      ''' Any change to the yes/no answer clears the contribution type. This keeps the chain of
      ''' answer, type and notes in line with the lock rules in RefreshState.
      ''' </summary>
      Public Sub NonUSEmployerPensionYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

         Try
            With _cfg.Fields
               If Not .NonUSEmployerPensionYNAnswerIDComboBox.SelectedValue.HasValue Then
                  .NonUSEmployerPensionContributionTypeIDComboBox.SelectedValue = Nothing
               End If
               If .NonUSEmployerPensionYNAnswerIDComboBox.SelectedValue.HasValue Then
                  .NonUSEmployerPensionContributionTypeIDComboBox.SelectedValue = Nothing
               End If

               _cfg.DataBinder.IsDirty = True
               Main_RefreshControlPermissions(UserInteractionType.NoSpecifiedGrid)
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
      ''' Copy of the binder's dirty flag as it stood at the last Main_RefreshControlPermissions
      ''' call.
      ''' </summary>
      Private _isFormDirty As Boolean

      ''' <summary>
      ''' Sets the modal layer of Save and Cancel permissions from the dirty flag alone. For
      ''' example, IsDirty True gives an Editable Save and a Cancel captioned &amp;Cancel, while
      ''' IsDirty False hides Save and restores Cancel's default caption. The parameters are not
      ''' read in this body.
      ''' </summary>
      Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

         With _cfg.Fields

            ' Determine if record is dirty
            Dim currentDirtyFlag As Boolean = _cfg.DataBinder.IsDirty
            ' If specified, only change permissions when it's not a micro-management request
            Dim onlyWhenNotMicroManage As Boolean = True
            ' Only perform action if the flag has actually changed
            If Not (currentDirtyFlag = _isFormDirty) Then
               _isFormDirty = currentDirtyFlag
            End If

            'Save Button
            If currentDirtyFlag AndAlso onlyWhenNotMicroManage <> False Then
               .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
               .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

            'Cancel Button
            If currentDirtyFlag Then
               ' The ampersand makes C the mnemonic, matching the Alt+C shortcut handled in
               ' KeyDown.
               .MainCancelButton.Caption = "&Cancel"
            Else
               .MainCancelButton.ResetCaption()
            End If
            ' Cancel stays Editable whether or not the record is dirty.
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable

         End With

      End Sub


      ''' <summary>
      ''' Builds the rule flags from the current field values. Add and Edit are opposites, decided
      ''' by whether TaxReturnID has a value. Both combo flags treat an empty selection as True. For
      ''' example, with no contribution type chosen the notes are locked, and with no answer chosen
      ''' the contribution type is locked. Otherwise the flags read the ISNOTMORETHANEMPLOYER or
      ''' ISYES column of the selected row.
      ''' </summary>
      Protected Function GetState() As State
         With _cfg.Fields
            Return New State(Add:=Not .TaxReturnID.HasValue,
                             Edit:=.TaxReturnID.HasValue,
                             IsNotValidNationality:=ExactMatch(.IsNotValidNationality, True),
                             NonUSEmployerPensionContributionTypeID_IsNotMoreThanEmployer:=(Not .NonUSEmployerPensionContributionTypeIDComboBox.SelectedValue.HasValue OrElse ExactMatch(.NonUSEmployerPensionContributionTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.PensionContributionType.Fields.ISNOTMORETHANEMPLOYER), True)),
                             NonUSEmployerPensionYNAnswerID_IsNotYes:=(Not .NonUSEmployerPensionYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not (ExactMatch(.NonUSEmployerPensionYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True))),
                             TaxReturnStatusID_IsFinal:=ExactMatch(.TaxReturnStatusID_IsFinal, True),
                             VersionNo_GreaterThan1:=GreaterThan(.VersionNo, 1))
         End With
      End Function

      ''' <summary>
      ''' Recomputes permissions in three stages: reset each control to its default, mark it
      ''' NotEditable for each true flag that applies to it, then apply. Flags only ever lower a
      ''' control to NotEditable, so their order does not change the result and one true flag is
      ''' enough to lock a control. For example, a final tax return locks the answer, contribution
      ''' type, notes and Save even when every other flag is False.
      ''' </summary>
      Public Sub RefreshState()

         Try

            With _cfg.Fields

               'gets the state of all biz rules (flags)                                     
               _currentState = GetState()

               'STEP 1) RESET PERMISSIONS TO DEFAULT

               ' reset control permissions to their default  state
               .MainSaveButton.ControlPermissions.ResetState()
               ' Resetting first makes sure a lock set by an earlier call is dropped once its flag
               ' turns False; Save is reset just above for the same reason.
               .NonUSEmployerPensionContributionTypeIDComboBox.ControlPermissions.ResetState()
               .NonUSEmployerPensionNotesTextBox.ControlPermissions.ResetState()
               .NonUSEmployerPensionYNAnswerIDComboBox.ControlPermissions.ResetState()

               'STEP 2-3) EVALUATE STATE FLAGS AND OVERRIDE DEFAULT BUSINES RULES IN ORDER OF SEVERITY	

               'Check if the PIC is a Non US Person

               'Nationality 
               If CurrentState.IsNotValidNationality Then
                  ' The contribution type is locked by invalid nationality, a missing or non-yes
                  ' answer, a final return or a version above 1.
                  .NonUSEmployerPensionContributionTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NotEditable
               End If

               'Check the answer to the question in the question set for Employer contribution - is YNAnswerID (Yes)
               If CurrentState.NonUSEmployerPensionYNAnswerID_IsNotYes Then
                  .NonUSEmployerPensionContributionTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NotEditable
               End If

               If CurrentState.TaxReturnStatusID_IsFinal Then
                  .NonUSEmployerPensionContributionTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NotEditable
               End If
               'TR version is greater than 1
               If CurrentState.VersionNo_GreaterThan1 Then
                  .NonUSEmployerPensionContributionTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NotEditable
               End If

               'Bucket 2   Check if the PIC is a Non US Person 
               ' Nationality 
               If CurrentState.IsNotValidNationality Then
                  .NonUSEmployerPensionNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.NotEditable
               End If

               '2Check Type of contribution is not more than the amount of Employer contribution 
               If CurrentState.NonUSEmployerPensionContributionTypeID_IsNotMoreThanEmployer Then
                  ' The notes are locked when the selected type is flagged not more than employer,
                  ' and also when no type is selected at all.
                  .NonUSEmployerPensionNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.NotEditable
               End If

               If CurrentState.TaxReturnStatusID_IsFinal Then
                  .NonUSEmployerPensionNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.NotEditable
               End If
               'TR version is greater than 1
               If CurrentState.VersionNo_GreaterThan1 Then
                  .NonUSEmployerPensionNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.NotEditable
               End If

               '3     1) Check if the PIC is a Non US Person 
               'Nationality 
               If CurrentState.IsNotValidNationality Then
                  ' The yes/no answer depends on no other field, only on nationality, final status
                  ' and version.
                  .NonUSEmployerPensionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NotEditable
               End If
               '4     3) Check if TR is finalised
               If CurrentState.TaxReturnStatusID_IsFinal Then
                  .NonUSEmployerPensionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NotEditable
               End If

               '5     4) TR version is greater than 1
               If CurrentState.VersionNo_GreaterThan1 Then
                  .NonUSEmployerPensionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NotEditable
               End If

               'Bucket 4 Save button
               'Nationality
               If CurrentState.IsNotValidNationality Then
                  ' This state lock on Save sits on top of the modal permission set in
                  ' Main_RefreshControlPermissions.
                  .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.NotEditable
               End If
               'TaxReturnStatusID = Final
               If CurrentState.TaxReturnStatusID_IsFinal Then
                  .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.NotEditable
               End If

               '3     4) TR version is greater than 1
               If CurrentState.VersionNo_GreaterThan1 Then
                  .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.NotEditable
               End If

               ' BucketLast    re-apply permission type Based on record state and permission states
               .NonUSEmployerPensionContributionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
               ' Permissions are applied only after every flag has been evaluated, so each control
               ' is applied once with its final state permission.
               .NonUSEmployerPensionNotesTextBox.ControlPermissions.ApplyPermissionType()
               .NonUSEmployerPensionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
               .MainSaveButton.ControlPermissions.ApplyPermissionType()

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
      ''' Saves only when Save is currently Editable and the binder's pre-save step returns True. It
      ''' then picks one follow-up: close-on-save sets the dialog result to OK; otherwise the screen
      ''' is re-initialised, keeping the saved TaxReturnID unless reset-on-save is set. If both
      ''' close and reset flags are set, the result is set to OK and the second block still
      ''' re-initialises the screen. Exceptions are not caught here and pass to the caller.
      ''' </summary>
      Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

         Dim proceedAfterSave As Boolean = True
         ' process record save

         With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
               If _cfg.DataBinder.Main_PreSave Then
                  Dim saveResult As Boolean = _cfg.DataBinder.Main_Save
                  'goto next mode or re-initialise screen
                  If saveResult And proceedAfterSave Then
                     If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                     ElseIf Not _cfg.IsResetOnSave Then
                        ' The TaxReturnID is copied into the spawn parameters before Refresh, so
                        ' the refresh receives the saved record's ID.
                        _cfg.IsInitialised = False
                        'allow the TR ID to bubble up to parent screens to get the updated child screens 
                        _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                        _cfg.Refresh()
                     End If
                  End If
                  'always open a fresh screen if the config is set as such
                  If saveResult And proceedAfterSave AndAlso _cfg.IsResetOnSave Then
                     ' Reset-on-save refreshes without copying TaxReturnID into the spawn
                     ' parameters.
                     _cfg.IsInitialised = False
                     _cfg.Refresh()
                  End If
               End If
            End If
         End With

      End Sub

      ''' <summary>
      ''' Sets the Cancel result before closing, whether reached by a click or by Alt+C from
      ''' KeyDown. The dirty flag is not checked here, so pending changes are closed without saving.
      ''' </summary>
      Public Sub CancelButton_Click(sender As Object, e As EventArgs)

         With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
         End With

      End Sub

   End Class

End Namespace
