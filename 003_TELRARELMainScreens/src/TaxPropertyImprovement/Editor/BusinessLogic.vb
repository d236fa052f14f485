' Drives the tax property improvement editor screen: it reacts to keys and field edits, decides
' which buttons and inputs the user may use, and runs save, cancel and delete. Each field-change
' handler marks the data binder dirty and then calls Main_RefreshControlPermissions, which
' combines that dirty flag with Main_IsValid to set the modal permissions of save, cancel and
' delete. RefreshState builds a State snapshot through GetState and turns it into per-control
' state permissions, resetting them first and applying them last. All shared data lives on the
' Configuration passed to the constructor, and most handlers report failures through
' SetAbortAndClose followed by MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxPropertyImprovement.Editor
'''<summary>Contains the code for your screen's business logic</summary>
Public Class BusinessLogic


  ''' <summary>
  ''' Supplies the fields, data binder, dialog form and abort flags; every method here reads and
  ''' writes screen data through it.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Last snapshot taken by RefreshState; it stays Nothing until RefreshState has run once.
  ''' </summary>
  Private _currentState As State

  Friend ReadOnly Property CurrentState() As State
    Get
      Return _currentState
    End Get
  End Property


  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Maps function keys and Alt combinations to screen actions. F7 and F8 pass False and True to
  ''' SelectNextControl to move forward or back. Alt+S and Alt+C call the click handlers directly,
  ''' but only when the button's current permission is Allowed, so a denied button cannot be
  ''' triggered from the keyboard.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg
        If e.KeyCode = Keys.F7 Then
          'F7 - Next Control
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
        ElseIf e.KeyCode = Keys.F8 Then
          'F8 Previous Control
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
        ElseIf e.KeyCode = Keys.F12 Then
          'F12 - Save and highlight the save button
          _cfg.Fields.MainSaveButton.Highlight()
        ElseIf (e.Alt = True) And (e.KeyCode = Keys.S) Then
          'ALT+S - Save
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Allowed Then .Fields.MainSaveButton.Select() : .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F11 Then
          'F11 - Cancel and highlight the cancel button
          _cfg.Fields.MainCancelButton.Highlight()
        ElseIf (e.Alt = True) And (e.KeyCode = Keys.C) Then
          'ALT+C - Cancel
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Allowed Then .Fields.MainCancelButton.Select() : .BusinessLogic.CancelButton_Click(Nothing, Nothing)
        End If
      End With
    Catch ex As ScreenDataException
      ' A ScreenDataException carries parameter text and a user-facing message, so all of it is
      ' passed on; any other exception passes only itself.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' Runs after either catch; the abort flag set there hands the failure to the main form.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub


  ''' <summary>
  ''' Fills the read-only address from the chosen property. When the address box ends up Nothing,
  ''' Main_IsValid returns False and save stays denied.
  ''' </summary>
  Public Sub TaxPropertyID_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If Not .TaxPropertyID Is Nothing Then
          .PropertyShortAddressTextBox.Value = RENNONOR.DataLayer.TaxProperty_SimpleList.[Get](.TaxPropertyID, Nothing, False, False, Nothing).GetSingleValue(Of String)(TaxProperty_SimpleList.Fields.PROPERTYSHORTADDRESS, True)
        Else
          ' Clearing the address when no property is chosen keeps the address of a previous
          ' property from showing.
          .PropertyShortAddressTextBox.Value = Nothing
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
  Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        ' IsDirty must be set before the refresh, because Main_RefreshControlPermissions reads it
        ' to decide whether save is allowed.
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChange)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub
  Public Sub ImprovementAmtTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChange)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub
  Public Sub ImprovementDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChange)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub
  Public Sub ImprovementTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        ' Both branches clear the free text, so any change of improvement type empties it.
        If .ImprovementTypeIDComboBox.SelectedValue Is Nothing Then
          .OtherImprovementTextTextBox.Value = Nothing
        End If
        If .ImprovementTypeIDComboBox.SelectedValue IsNot Nothing Then
          .OtherImprovementTextTextBox.Value = Nothing
        End If
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChange)
        ' RefreshState recomputes whether the free text box is disabled for the newly chosen type.
        Me.RefreshState()
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub
  Public Sub OtherImprovementTextTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChange)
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
    ''' Save is allowed only when the screen is dirty and valid. For example, dirty with no currency
    ''' chosen makes Main_IsValid False, so save is Denied. Cancel is allowed in every case. Delete
    ''' is allowed only when the record has an ID, that is, when it already exists.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
    With _cfg.Fields
      Dim TaxPropertyImprovement_Is_Dirty = _cfg.DataBinder.IsDirty
      Dim BusinessLogic_Is_Valid = True
      If Not Main_IsValid() Then
        BusinessLogic_Is_Valid = False
      End If
      ' Keeps the reference field in step with the current dirty flag.
      If TaxPropertyImprovement_Is_Dirty <> Reference_TaxPropertyImprovement_Is_Dirty Then
        Reference_TaxPropertyImprovement_Is_Dirty = TaxPropertyImprovement_Is_Dirty
      End If
      If TaxPropertyImprovement_Is_Dirty AndAlso BusinessLogic_Is_Valid Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allowed
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Denied
      End If

      ' A clean screen shows the button's default caption; once there are edits it reads Cancel,
      ' with C as its access key.
      If Not TaxPropertyImprovement_Is_Dirty Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allowed

      If .TaxPropertyImprovementID.HasValue Then
        .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allowed
      Else
        .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Denied
      End If
    End With
  End Sub
  Private Reference_TaxPropertyImprovement_Is_Dirty As Boolean
  ''' <summary>
  ''' Returns False at the first missing required value: property, currency, amount, date, type,
  ''' then the looked-up address. The other-improvement free text is not checked here.
  ''' </summary>
  Public Function Main_IsValid() As Boolean
    With _cfg.Fields
      If Not .TaxPropertyID.HasValue Then
        Return False
      End If
      If Not .CurrencyIDComboBox.SelectedValue.HasValue Then
        Return False
      End If
      If .ImprovementAmtTextBox.Value Is Nothing Then
        Return False
      End If
      If Not .ImprovementDateDatePicker.Value.HasValue Then
        Return False
      End If
      If Not .ImprovementTypeIDComboBox.SelectedValue.HasValue Then
        Return False
      End If
      If .PropertyShortAddressTextBox.Value Is Nothing Then
        Return False
      End If
    End With
    Return True
  End Function

  ''' <summary>
  ''' The State arguments, in order, are: new record (no ID), existing record, proforma flag exactly
  ''' True, and type not "other". OrElse stops SelectedDataRow from being read when no type is
  ''' chosen. For example, a chosen type whose ISOTHER is True makes the fourth argument False.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Return New State(Not .TaxPropertyImprovementID.HasValue, .TaxPropertyImprovementID.HasValue, GeneralHelpers.ExactMatch(.HasProformaData, True), ((.ImprovementTypeIDComboBox.SelectedValue Is Nothing) OrElse Not (GeneralHelpers.ExactMatch(.ImprovementTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(ImprovementType.Fields.ISOTHER), True))))
    End With
  End Function

  Public Sub RefreshState()
    Try
      With _cfg.Fields
        ' Taking the snapshot once means every rule below works from the same values.
        _currentState = GetState()
        'Reset permissions
        .MainSaveButton.ControlPermissions.ResetState()
        .MainDeleteButton.ControlPermissions.ResetState()
        .CurrencyIDComboBox.ControlPermissions.ResetState()
        .ImprovementAmtTextBox.ControlPermissions.ResetState()
        .ImprovementDateDatePicker.ControlPermissions.ResetState()
        .ImprovementTypeIDComboBox.ControlPermissions.ResetState()
        .OtherImprovementTextTextBox.ControlPermissions.ResetState()
        'Statespecific permissions
        If _currentState.HasProformaData Then .CurrencyIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Editable
        If _currentState.HasProformaData Then .ImprovementAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Editable
        If _currentState.HasProformaData Then .ImprovementDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Editable
        If _currentState.HasProformaData Then .ImprovementTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Editable
        If _currentState.HasProformaData Then .OtherImprovementTextTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Editable
        ' The free text is disabled whenever no type is chosen or the chosen type's ISOTHER flag is
        ' not True, so this line can apply even without proforma data.
        If _currentState.ImprovementTypeID_IsNotOther Then .OtherImprovementTextTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

        ' Save and delete become editable only with proforma data; their modal permissions are set
        ' separately by Main_RefreshControlPermissions.
        If _currentState.HasProformaData Then
          .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Editable
          .MainDeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Editable
        End If
        ' Permissions take effect only when applied. Applying after all state assignments lets the
        ' Disabled override on the free text win over the Editable set just before it. Without
        ' proforma data, the inputs keep only their reset permissions.
        .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
        .ImprovementAmtTextBox.ControlPermissions.ApplyPermissionType()
        .ImprovementDateDatePicker.ControlPermissions.ApplyPermissionType()
        .ImprovementTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .OtherImprovementTextTextBox.ControlPermissions.ApplyPermissionType()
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

  ''' <summary>
  ''' The save goes ahead only when the button is Allowed and Main_PreSave passes. The outcome of a
  ''' successful Main_Save depends on the configuration flags checked below.
  ''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
    Dim success As Boolean = True
    With _cfg.Fields
      'Only continue with the save if the button is in an editable state
      'Note: The check for the value is realistically only needed if the button is in autohide state, it doesn't hurt to do this (and it becomes required if we force return key through the button)
      If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Allowed Then
        'If there is presave validation call it
        If _cfg.DataBinder.Main_PreSave() Then
          'Call the actual save function in the databinder
          Dim thisSave As Boolean = _cfg.DataBinder.Main_Save()

          'Update success variable in case other saves happen before the save procedure ends
          If (thisSave And success) Then
            ' Close-on-save takes priority: it sets DialogResult OK and skips the reload.
            If _cfg.IsCloseOnSave Then
              _cfg.DialogForm.DialogResult = DialogResult.OK
            ElseIf Not _cfg.IsResetOnSave Then
              _cfg.IsInitialised = False
              ' Passing the saved ID reloads the record as an existing one, so
              ' TaxPropertyImprovementID.HasValue then allows delete.
              _cfg.SpawnParameters.TaxPropertyImprovementID = .TaxPropertyImprovementID
              _cfg.Refresh()
            End If
          End If

          'If required reset the screen regardless of what else we did
          If thisSave And success Then
            ' Reset-on-save re-initialises without setting an ID.
            If _cfg.IsResetOnSave Then
              _cfg.IsInitialised = False
              _cfg.Refresh()
            End If
          End If
        End If
      End If

    End With
  End Sub
  ''' <summary>
  ''' Cancel sets the Cancel result and closes the dialog; no unsaved-change prompt is shown here.
  ''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
      _cfg.DialogForm.Close()
    End With
  End Sub
  ''' <summary>
  ''' OK is set only after the user answers Yes and the binder's Delete reports success; if the user
  ''' declines or the delete fails, the dialog result stays untouched.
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
