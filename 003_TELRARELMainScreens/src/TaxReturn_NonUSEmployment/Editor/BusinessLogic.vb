' Drives the non-US employment part of a tax return screen: three cascading yes/no combo boxes, a
' grid of tax employers, and save and cancel buttons. Combo box changes mark the data binder dirty
' and call Main_RefreshControlPermissions. That method switches modal permissions only when the
' dirty flag changes. RefreshState then snapshots the field values into a State and locks or hides
' controls from it. The add and edit buttons open the tax employer editor as a dialog and refresh
' this screen afterwards. Saving runs the binder's pre-save, then a custom pre-save hook, then the
' binder save, before closing, reloading or resetting.
Imports TELRAREL.Common
Imports TELRAREL.Common.Columns
Imports TELRAREL.Common.Columns.Enums
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main
Imports TELRAREL.Main.Helpers
Imports TELRAREL.Main.Screens.Gen.TaxReturn_NonUSEmployment.Screens.GridEditors.AddEditTaxEmployerGrid

Namespace TaxReturn_NonUSEmployment.Editor

Public Class BusinessLogic

  ''' <summary>
  ''' Screen configuration used by every handler here: fields, data binder, dialog form, spawn
  ''' parameters and the abort-and-close error path.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Only RefreshState replaces this snapshot; RefreshState_Grid builds its own State and leaves
  ''' this one unchanged.
  ''' </summary>
  Private _currentState As State

  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property

  Public Sub MAIN_ADDTAXEMPLOYERBUTTON_Click(sender As Object, e As System.EventArgs)

    With _cfg

      With _cfg.Fields

        Dim spawnParams As New Screens.TaxEmployer.Editor.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID}
        ' Opens the tax employer editor as a dialog with only the tax return ID set in its spawn
        ' parameters.
        Dim result = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.TaxEmployer.Editor.Configuration), spawnParams)

        ' Reloads only when the binder is not dirty, so the reload does not replace pending edits
        ' on this screen. A cancelled dialog still triggers a reload if it reports row-version
        ' validation.
        If Not _cfg.DataBinder.IsDirty AndAlso (result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation) Then _cfg.Refresh()
      End With
    End With

    Return

  End Sub

  Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

    Try
      With _cfg
        ' F7 moves focus to the previous control and F8 to the next, starting from the active
        ' control. The branches are tested in order, so only the first matching key acts.
        If e.KeyCode = Keys.F7 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
        ElseIf e.KeyCode = Keys.F8 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
        ElseIf e.KeyCode = Keys.F12 Then
          _cfg.Fields.MainSaveButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Keys.S Then
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            .Fields.MainSaveButton.Select()
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
        ElseIf e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Keys.C Then
          ' Main_RefreshControlPermissions always sets the cancel button's modal permission to
          ' Enabled, so any block on Alt+C comes from its other permission layers.
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End If
      End With
    Catch exScreen As ScreenDataException
      ' A failure flags the screen for abort, and the Finally block then reports the critical
      ' error, so exceptions from these branches do not propagate out of the key handler.
      _cfg.SetAbortAndClose(exScreen, exScreen.Message, exScreen.ParameterText, exScreen.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

    Return

  End Sub

  Public Sub RefreshGrids_MainTab(sender As Object, e As System.EventArgs)

    ' The grid is initialised lazily, on the first refresh that finds it uninitialised.
    If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
    _cfg.BusinessLogic.RefreshState_Grid()

    ' Data is reloaded when the screen is not yet initialised (as after a save sets IsInitialised
    ' to False), when the grid holds edits, or when Grid_DATA is not valid. Otherwise the existing
    ' rows are kept.
    If Not _cfg.IsInitialised OrElse
        _cfg.Fields.Grid.IsDirty OrElse
        Not Grid_DATA.IsValid() Then
      _cfg.DataBinder.Refresh_Grid()
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
    End If

  End Sub

  Public Sub RefreshState_Grid()

    Try
      With _cfg

        With .Fields
          Dim screenState = GetState()
          ' State permissions are reset before the rules run, so a condition that no longer holds
          ' does not leave the grid or the button hidden.
          .Grid.ControlPermissions.ResetState()

          Fields.Grid_Columns.EditTaxEmployerButton.ControlPermissions.ResetState()
          ' With no tax employer the whole grid is hidden. The grid's permissions take effect
          ' through Grid.ApplyPermissionType in Main_RefreshControlPermissions, while the edit
          ' button's are applied below.
          If screenState.HasNoTaxEmployer Then .Grid.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible

          ' Each rule only sets NotVisible, so the edit button is hidden if either the nationality
          ' is not valid or the return is final.
          If screenState.IsNotValidNationality Then Fields.Grid_Columns.EditTaxEmployerButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible

          If screenState.TaxReturnStatusID_IsFinal Then Fields.Grid_Columns.EditTaxEmployerButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible

          Fields.Grid_Columns.EditTaxEmployerButton.ControlPermissions.ApplyPermissionType()
        End With
      End With
    Catch exScreen As ScreenDataException
      _cfg.SetAbortAndClose(exScreen, exScreen.Message, exScreen.ParameterText, exScreen.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

    Return

  End Sub


  Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

    With _cfg

      With .Fields
        ' Only the edit button is handled; any other button name falls through with no action.
        Select Case buttonName

          Case Is = "GRID_EDITTAXEMPLOYERBUTTON"
            ' Rows without a TaxEmployerID are skipped, so nothing opens for them.
            If row.Value(Fields.Grid_Columns.TaxEmployerID) IsNot Nothing Then
              'Open the edit screen, passing the id of the tax employer to edit. If the id is null/nothing, we are probably adding a new record.
              Dim spawnParams As New Screens.TaxEmployer.Editor.SpawnParameters With {.TaxEmployerID = CType(row.Value(Fields.Grid_Columns.TaxEmployerID), Integer?)}
              Dim result = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.TaxEmployer.Editor.Configuration), spawnParams)

              ' Unlike the add button handler, this refresh does not check the dirty flag first.
              If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                _cfg.Refresh()
              End If
            End If

        End Select
      End With
    End With

  End Sub

  Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

    With _cfg.Fields
      ' A double-click opens the editor when the edit button is enabled, or when it is read-only
      ' but neither a data action nor modal. Main_RefreshControlPermissions makes the button
      ' read-only while the screen is dirty, so these two flags decide whether double-click still
      ' works then.
      If Fields.Grid_Columns.EditTaxEmployerButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse
         (Fields.Grid_Columns.EditTaxEmployerButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly AndAlso
          Not Fields.Grid_Columns.EditTaxEmployerButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditTaxEmployerButton.ControlPermissions.IsModal) Then
        Grid_ButtonClick(sender, "GRID_EDITTAXEMPLOYERBUTTON", row)
      End If
    End With

    Return

  End Sub

  Public Sub NonUSEmploymentStockOptionFileYNAnswerIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

    Try
      With _cfg.Fields


        'As there are no validations to run we will just set the IsDirty flag and call Main_RefreshControlPermissions
        _cfg.DataBinder.IsDirty = True
        ' UserInteractionType.None leaves the combo boxes' modal permissions untouched, so only
        ' the add, edit, save and cancel buttons react to a dirty change.
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)
      End With
    Catch exScreen As ScreenDataException
      _cfg.SetAbortAndClose(exScreen, exScreen.Message, exScreen.ParameterText, exScreen.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

    Return

  End Sub


  Public Sub NonUSEmploymentStockOptionYNAnswerIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

    Try
      With _cfg.Fields

        ' The two checks together cover both cases, so every change of the stock option answer
        ' clears the file answer.
        If Not .NonUSEmploymentStockOptionYNAnswerIDComboBox.SelectedValue.HasValue Then
          .NonUSEmploymentStockOptionFileYNAnswerIDComboBox.SelectedValue = Nothing
        End If

        If .NonUSEmploymentStockOptionYNAnswerIDComboBox.SelectedValue.HasValue Then
          .NonUSEmploymentStockOptionFileYNAnswerIDComboBox.SelectedValue = Nothing
        End If

        'As there are no validations to run we will just set the IsDirty flag and call Main_RefreshControlPermissions
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)
        ' RefreshState is needed because the file answer's read-only state depends on whether this
        ' answer is yes.
        Me.RefreshState()
      End With
    Catch exScreen As ScreenDataException
      _cfg.SetAbortAndClose(exScreen, exScreen.Message, exScreen.ParameterText, exScreen.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

    Return


  End Sub

  Public Sub NonUSEmploymentYNAnswerIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

    Try
      With _cfg.Fields

        ' As with the stock option handler, both branches clear the dependent answer, here the
        ' stock option answer.
        If Not .NonUSEmploymentYNAnswerIDComboBox.SelectedValue.HasValue Then
          .NonUSEmploymentStockOptionYNAnswerIDComboBox.SelectedValue = Nothing
        End If

        If .NonUSEmploymentYNAnswerIDComboBox.SelectedValue.HasValue Then
          .NonUSEmploymentStockOptionYNAnswerIDComboBox.SelectedValue = Nothing
        End If

        'As there are no validations to run we will just set the IsDirty flag and call Main_RefreshControlPermissions
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)
        ' RefreshState re-evaluates the stock option box and the add button, which both depend on
        ' this answer. Example: answering no makes the stock option box read-only and hides the
        ' add button.
        Me.RefreshState()
      End With
    Catch exScreen As ScreenDataException
      _cfg.SetAbortAndClose(exScreen, exScreen.Message, exScreen.ParameterText, exScreen.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

    Return


  End Sub


  Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

    With _cfg.Fields
      Dim isDirty = _cfg.DataBinder.IsDirty
      Dim isValid = True
      ' Modal permissions are reassigned only when the binder's flag differs from the cached
      ' _isDirty, so repeated calls while the screen stays dirty leave them as they are.
      Dim isDirtyChanged = (isDirty <> _isDirty)
      If isDirtyChanged Then
        _isDirty = isDirty

        Dim modalPermission As RalnoRo.WinForms.Security.PermissionType
        Dim modalPermission_AddButtons As RalnoRo.WinForms.Security.PermissionType

        ' Example: the first edit on a clean screen flips _isDirty from False to True. The add
        ' button becomes NotVisible and the edit button ReadOnly. For Control or Grid interactions
        ' the three combo boxes also become ReadOnly. A later flip back to clean restores Enabled.
        If isDirty Then
          modalPermission = RalnoRo.WinForms.Security.PermissionType.ReadOnly
          modalPermission_AddButtons = RalnoRo.WinForms.Security.PermissionType.NotVisible
        Else
          modalPermission = RalnoRo.WinForms.Security.PermissionType.Enabled
          modalPermission_AddButtons = RalnoRo.WinForms.Security.PermissionType.Enabled
        End If

        'Set the modal permission types for the Main tab controls.
        If userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Control Then

          .NonUSEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalPermission

          .NonUSEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalPermission

          .NonUSEmploymentYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalPermission

        ElseIf userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Grid Then

          .NonUSEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalPermission

          .NonUSEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalPermission

          .NonUSEmploymentYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalPermission

        End If
        .Main_AddTaxEmployerButton.ControlPermissions.ModalPermissionType = modalPermission_AddButtons
        Fields.Grid_Columns.EditTaxEmployerButton.ControlPermissions.ModalPermissionType = modalPermission

      End If

      ' isValid is always True here, so Save is shown exactly when the binder is dirty and hidden
      ' otherwise.
      Dim saveAllowed = (isDirty AndAlso isValid)

      If saveAllowed Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible
      End If

      ' A dirty screen shows "&Cancel", with C as its mnemonic; a clean one returns to the default
      ' caption. Either way the button stays enabled.
      If Not isDirty Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

      ' Applies the grid's combined permissions, including the state set by RefreshState_Grid.
      .Grid.ApplyPermissionType()
    End With

    Return

  End Sub


  Protected Function GetState() As State

    With _cfg.Fields
      ' Flags are rebuilt from the current field values on each call, each compared with a fixed
      ' True or False through ExactMatch. For the two yes/no answers, OrElse skips reading
      ' SelectedDataRow when nothing is selected. Example: no selection gives IsNotYes True, a row
      ' whose ISYES is False also gives True, and only ISYES True gives False.
      Return New State(Not .TaxReturnID.HasValue,
                       .TaxReturnID.HasValue,
                       TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.HasTaxEmployer, False),
                       TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
                       (Not .NonUSEmploymentStockOptionYNAnswerIDComboBox.SelectedValue.HasValue OrElse
                        Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.NonUSEmploymentStockOptionYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True)),
                       (Not .NonUSEmploymentYNAnswerIDComboBox.SelectedValue.HasValue OrElse
                        Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.NonUSEmploymentYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True)),
                       TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))
    End With

  End Function

  Public Sub RefreshState()

    Try
      With _cfg

        With .Fields
          _currentState = GetState()

          ' All five controls are reset first so that rules from an earlier snapshot do not
          ' linger. Each rule below only narrows a permission, so several rules on one control act
          ' as an OR.
          .MainSaveButton.ControlPermissions.ResetState()
          .NonUSEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.ResetState()
          .NonUSEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.ResetState()
          .NonUSEmploymentYNAnswerIDComboBox.ControlPermissions.ResetState()
          .Main_AddTaxEmployerButton.ControlPermissions.ResetState()

          ' Invalid nationality or a final return locks every answer box and the save button. The
          ' file answer also locks when the stock option answer is not yes, and the stock option
          ' answer locks when the employment answer is not yes, giving a cascade.
          If _currentState.IsNotValidNationality Then .NonUSEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

          If _currentState.NonUSEmploymentStockOptionYNAnswerID_IsNotYes Then .NonUSEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

          If _currentState.TaxReturnStatusID_IsFinal Then .NonUSEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

          If _currentState.IsNotValidNationality Then .NonUSEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

          If _currentState.NonUSEmploymentYNAnswerID_IsNotYes Then .NonUSEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

          If _currentState.TaxReturnStatusID_IsFinal Then .NonUSEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

          If _currentState.IsNotValidNationality Then .NonUSEmploymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

          If _currentState.TaxReturnStatusID_IsFinal Then .NonUSEmploymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

          If _currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

          If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

          ' The add button is hidden rather than made read-only, under the same nationality and
          ' final rules plus a not-yes employment answer.
          If _currentState.IsNotValidNationality Then .Main_AddTaxEmployerButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible

          If _currentState.NonUSEmploymentYNAnswerID_IsNotYes Then .Main_AddTaxEmployerButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible

          If _currentState.TaxReturnStatusID_IsFinal Then .Main_AddTaxEmployerButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible


          ' State changes only take effect once ApplyPermissionType runs for each control; the
          ' grid and edit button are handled in RefreshState_Grid instead.
          .NonUSEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()

          .NonUSEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()

          .NonUSEmploymentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()

          .Main_AddTaxEmployerButton.ControlPermissions.ApplyPermissionType()

          .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
      End With
    Catch exScreen As ScreenDataException
      _cfg.SetAbortAndClose(exScreen, exScreen.Message, exScreen.ParameterText, exScreen.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

    Return

  End Sub

  Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)

    Dim ok = True

    With _cfg


      With _cfg.Fields
        ' Alt+S calls this with Nothing for sender and e; this check still guards those direct
        ' calls.
        If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then

          ' DataBinder.Main_PreSave must return True before the custom hook runs; a False result
          ' ends the click with no message here.
          If _cfg.DataBinder.Main_PreSave() Then ' save all data
            Try
              _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)

              ' A failed hook stops the save, and its message is shown only if it has one.
              If Not _cfg.CustomMethodResult.Success Then
                If _cfg.CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                Exit Sub
              End If
            Catch ex As Exception
              ' Only exceptions from the custom hook are caught here. The message reads "An error
              ' occurred while performing the pre save action:", then two line breaks and the
              ' exception text.
              MainForm.LogCustomMethodException(ex) ' exception raised in PreSave method.
              MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
              Exit Sub
            End Try

            Dim resultOK = _cfg.DataBinder.Main_Save()

            ' ok is never set to False in this method, so the outcome rests on Main_Save alone.
            If resultOK And ok Then

              If _cfg.IsCloseOnSave Then
                _cfg.DialogForm.DialogResult = DialogResult.OK
              ElseIf Not _cfg.IsResetOnSave Then
                ' Clearing IsInitialised makes RefreshGrids_MainTab reload the grid on the next
                ' refresh. Copying TaxReturnID into the spawn parameters makes the reload target
                ' the same return.
                _cfg.IsInitialised = False
                _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                _cfg.Refresh()
              End If
            End If

            ' Runs independently of the branch above, so a screen set both to close and to reset
            ' on save sets DialogResult OK and still refreshes.
            If resultOK And ok AndAlso _cfg.IsResetOnSave Then
              _cfg.IsInitialised = False
              _cfg.Refresh()
            End If
          End If
        End If
      End With
    End With

    Return

  End Sub

  Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)

    With _cfg


      With _cfg.Fields
        ' Closes without a dirty check. The add and edit handlers see Cancel and refresh only if
        ' row-version validation is reported.
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
        _cfg.DialogForm.Close()
      End With
    End With

    Return

  End Sub


  ''' <summary>
  ''' Dirty flag seen by the last Main_RefreshControlPermissions call. Starting at False means a
  ''' first call on a clean screen changes no modal permissions.
  ''' </summary>
  Private _isDirty As Boolean 'Default value is false.

End Class

End Namespace
