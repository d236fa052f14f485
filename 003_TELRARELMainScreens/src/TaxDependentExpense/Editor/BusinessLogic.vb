' Drives an editor dialog for one tax dependent expense: keyboard shortcuts, loading the dependent
' and provider lists for the chosen tax return, tracking unsaved edits, and save, cancel and
' delete. Every handler works through the shared Configuration in _cfg, which supplies the fields,
' the DataBinder and the dialog form. Edit handlers set DataBinder.IsDirty and call
' Main_RefreshControlPermissions, which uses Main_IsValid to decide whether Save is shown.
' RefreshState builds a State from the field values and layers state-based disables on top of the
' modal and dependency permissions set elsewhere. Errors are recorded with SetAbortAndClose, and
' each Finally block escalates to MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers

Namespace TaxDependentExpense.Editor
Public Class BusinessLogic

#Region "Properties and Constructor"

  ''' <summary>
  ''' Set once in the constructor and used by every method for fields, data binding, dialog control
  ''' and abort handling.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Written only by RefreshState, so CurrentState reflects the fields as they were at the last
  ''' refresh.
  ''' </summary>
  Private _currentState As State

  ''' <summary>
  ''' Gets the current state of the screen.
  ''' </summary>
  ''' <value>The state of the screen.</value>
  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property

  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region "SCREEN - KeyDown"

  ''' <summary>
  ''' F7 and F8 call SelectNextControl from the active control with the flag False and True
  ''' respectively, while F12 and F11 only highlight Save or Cancel. Alt+S and Alt+C act only when
  ''' that button is currently Enabled.
  ''' </summary>
  Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

    Try

      With _cfg

        'Key Presses
        Select Case True
          Case e.KeyCode = Keys.F7
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

          Case e.KeyCode = Keys.F8
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

          Case e.KeyCode = Keys.F12
            _cfg.Fields.MainSaveButton.Highlight()

          Case e.Alt And e.KeyCode = Keys.S
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.MainSaveButton.Select()
              ' Calls the click handler directly with Nothing arguments, and that handler checks
              ' the Save permission again itself.
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If

          Case e.KeyCode = Keys.F11
            _cfg.Fields.MainCancelButton.Highlight()

          Case e.Alt And e.KeyCode = Keys.C
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If

        End Select

      End With

    Catch ex As ScreenDataException

      ' A ScreenDataException carries its own parameter text and user message, while any other
      ' exception passes only the exception object.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception

      _cfg.SetAbortAndClose(ex)
    Finally

      ' The flag is checked whether or not this call set it, so an abort recorded by any earlier
      ' step still reaches ScreenCriticalError here.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

#End Region

#Region "CONTROL - TaxReturnID_TextChanged"

  ''' <summary>
  ''' Rebuilds both lookup combos for the new tax return, or disables them when no return is set,
  ''' and then caches whether that return is final.
  ''' </summary>
  Public Sub TaxReturnID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    Try

      With _cfg.Fields

        ' The selection is cleared first, so a dependent belonging to the previous return cannot
        ' stay selected under the new one.
        .TaxDependentIDComboBox.SelectedValue = Nothing
        If .TaxReturnID.HasValue Then

          .TaxDependentIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled ' Control may have previously been disabled

          ' The list result is kept in the SCREENDATA cache item, and an unsuccessful result
          ' becomes a ScreenDataException, which takes the abort path below.
          SCREENDATA.TaxDependentIDComboBox_CACHEITEM =
            RENNONOR.DataLayer.TaxDependent_SimpleList.Get(.TaxReturnID)

          If Not SCREENDATA.TaxDependentIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TaxDependentIDComboBox_CACHEITEM, False, False)
          ' Events are suppressed only while Initialize fills the combo, and suppression is
          ' switched off straight after it.
          WFSV.IsSuppressEvents = True
          .TaxDependentIDComboBox.Initialize(SCREENDATA.TaxDependentIDComboBox_CACHEITEM.Data,
                                             TaxDependent_SimpleList.Fields.TAXDEPENDENTID,
                                             TaxDependent_SimpleList.Fields.DEPENDENTFULLNAME)
          WFSV.IsSuppressEvents = False

        Else

          .TaxDependentIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled

        End If

        .TaxDependentProviderIDComboBox.SelectedValue = Nothing
        If .TaxReturnID.HasValue Then

          .TaxDependentProviderIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled ' Control may have previously been disabled

          SCREENDATA.TaxDependentProviderIDComboBox_CACHEITEM =
            RENNONOR.DataLayer.TaxDependentProvider_SimpleList.Get(.TaxReturnID)

          If Not SCREENDATA.TaxDependentProviderIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TaxDependentProviderIDComboBox_CACHEITEM, False, False)
          WFSV.IsSuppressEvents = True
          ' The same load pattern as the dependent combo, keyed by provider ID and showing the
          ' provider's full name.
          .TaxDependentProviderIDComboBox.Initialize(SCREENDATA.TaxDependentProviderIDComboBox_CACHEITEM.Data,
                                             TaxDependentProvider_SimpleList.Fields.TAXDEPENDENTPROVIDERID,
                                             TaxDependentProvider_SimpleList.Fields.TAXDEPENDENTPROVIDERFULLNAME)
          WFSV.IsSuppressEvents = False

        Else

          .TaxDependentProviderIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled

        End If

        If .TaxReturnID.HasValue Then
          ' Stores the final flag from the tax return row; GetState later reads it to lock
          ' controls.
          .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
        Else
          ' With no return the flag is False, so RefreshState applies no final-return locks.
          .TaxReturnStatusID_IsFinal = False
        End If

      End With

    Catch ex As ScreenDataException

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

#Region "CONTROL - ExpenseAmt_TextChanged"

  ''' <summary>
  ''' Any change to the amount counts as an unsaved edit and recomputes the toolbar buttons.
  ''' </summary>
  Public Sub ExpenseAmtTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    Try

      With _cfg.Fields

        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Other)

      End With

    Catch ex As ScreenDataException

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

#Region "COMBO - TaxDependentIDComboBox_SelectedValueChanged"

  Public Sub TaxDependentIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    Try

      With _cfg.Fields

        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Other)

      End With

    Catch ex As ScreenDataException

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

#Region "COMBO - TaxDependentProviderIDComboBox_SelectedValueChanged"

  Public Sub TaxDependentProviderIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    Try

      With _cfg.Fields

        ' PrevCurrencyID takes the provider's default currency. When that is not Nothing, GetState
        ' sets HasPrevCurrencyID and the next RefreshState disables the currency combo.
        If .TaxDependentProviderIDComboBox.SelectedValue.HasValue Then
          .PrevCurrencyID = RENNONOR.DataLayer.TaxDependentProvider.Get(.TaxDependentProviderIDComboBox.SelectedValue).GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxDependentProvider.Fields.DEFAULTCURRENCYID, True)
        Else
          .PrevCurrencyID = Nothing
        End If


        ' The same default currency, fetched again, is written into the currency combo. Clearing
        ' the provider clears the currency as well.
        If .TaxDependentProviderIDComboBox.SelectedValue.HasValue Then
          .CurrencyIDComboBox.SelectedValue = RENNONOR.DataLayer.TaxDependentProvider.Get(.TaxDependentProviderIDComboBox.SelectedValue).GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxDependentProvider.Fields.DEFAULTCURRENCYID, True)
        Else
          .CurrencyIDComboBox.SelectedValue = Nothing
        End If


        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Other)

      End With

    Catch ex As ScreenDataException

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

#Region "COMBO - CurrencyIDComboBox_SelectedValueChanged"

  Public Sub CurrencyIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    Try

      With _cfg.Fields

        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Other)

      End With

    Catch ex As ScreenDataException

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

#Region "MAIN - Screen - Toolbar Stuff"

#Region "MAIN - RefreshControlPermissions"

  ''' <summary>
  ''' Save is shown only when the data is both dirty and valid. Cancel is always enabled, and Delete
  ''' appears only for a record that already has an ID. For example, if the screen is dirty but has
  ''' no amount, iv is False and Save stays hidden.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType,
                                      Optional ByVal gridName As String = Nothing)

    With _cfg.Fields
      Dim ds As Boolean = _cfg.DataBinder.IsDirty
      Dim iv As Boolean = True

      If Main_IsValid() Then
      Else
        iv = False
      End If

      Static wasDirty As Boolean
      If ds <> wasDirty Then
        wasDirty = ds
      End If

      If Not ds OrElse Not iv Then

        'ToolBar
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
      Else

        'ToolBar
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      End If

      ' A clean screen keeps the default Cancel caption. A dirty one shows "&Cancel", whose
      ' mnemonic matches the Alt+C case in KeyDown.
      If Not ds Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If

      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

      ' A non-Nothing TaxDependentExpenseID means the record already exists, so there is something
      ' to delete.
      If Not .TaxDependentExpenseID Is Nothing Then

        'ToolBar
        .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else

        'ToolBar
        .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
      End If

    End With
  End Sub

#End Region

#Region "MAIN - IsValid"

  ''' <summary>
  ''' Returns a boolean flag indicating whether all form data is valid.
  ''' </summary>
  Public Function Main_IsValid() As Boolean

    With _cfg.Fields

      ' All four inputs are required, and the checks stop at the first missing value in the order
      ' amount, dependent, provider, currency.
      If .ExpenseAmtTextBox.Value Is Nothing Then
        Return False
      ElseIf Not .TaxDependentIDComboBox.SelectedValue.HasValue Then
        Return False
      ElseIf Not .TaxDependentProviderIDComboBox.SelectedValue.HasValue Then
        Return False
      ElseIf Not .CurrencyIDComboBox.SelectedValue.HasValue Then
        Return False
      End If

      Return True
    End With
  End Function

#End Region

#Region "MAIN - GetState"

  ''' <summary>
  ''' The first two State arguments are opposite flags derived from whether the record has an ID.
  ''' The final flag counts only when it exactly matches True, so both Nothing and False give False.
  ''' </summary>
  Protected Function GetState() As State

    With _cfg.Fields
      Return New State(.TaxDependentExpenseID Is Nothing, .TaxDependentExpenseID IsNot Nothing, .PrevCurrencyID IsNot Nothing, GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, New Boolean?(True)))
    End With
  End Function

#End Region

#Region "MAIN - RefreshState"

  ''' <summary>
  ''' Each rule can only disable. For an existing expense on a final return, Edit and
  ''' TaxReturnStatusID_IsFinal are both True, and every listed control ends up disabled.
  ''' </summary>
  Public Sub RefreshState()

    Try
      With _cfg.Fields
        _currentState = GetState()

        ' Resetting comes first so that disables from an earlier state do not carry over, for
        ' example after a return stops being final.
        .MainSaveButton.ControlPermissions.ResetState()
        .MainDeleteButton.ControlPermissions.ResetState()
        .ExpenseAmtTextBox.ControlPermissions.ResetState()
        .TaxDependentIDComboBox.ControlPermissions.ResetState()
        .TaxDependentProviderIDComboBox.ControlPermissions.ResetState()
        .CurrencyIDComboBox.ControlPermissions.ResetState()

        If _currentState.HasPrevCurrencyID Then
          .CurrencyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If

        If _currentState.TaxReturnStatusID_IsFinal Then
          .CurrencyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If


        If _currentState.TaxReturnStatusID_IsFinal Then
          .ExpenseAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If

        If _currentState.Edit Then
          .TaxDependentIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If

        If _currentState.TaxReturnStatusID_IsFinal Then
          .TaxDependentIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If

        If _currentState.Edit Then
          .TaxDependentProviderIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If

        If _currentState.TaxReturnStatusID_IsFinal Then
          .TaxDependentProviderIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If

        If _currentState.TaxReturnStatusID_IsFinal Then
          .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
          .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        End If

        ' Permissions are applied only after every rule has run, so each control receives the
        ' combined result of all the rules.
        .ExpenseAmtTextBox.ControlPermissions.ApplyPermissionType()
        .TaxDependentIDComboBox.ControlPermissions.ApplyPermissionType()
        .TaxDependentProviderIDComboBox.ControlPermissions.ApplyPermissionType()
        .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()

      End With

    Catch ex As ScreenDataException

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

#Region "MAIN - Save Button"

  ''' <summary>
  ''' Re-checks the Save permission so that keyboard or direct calls cannot save while Save is not
  ''' enabled. A save is attempted only when Main_PreSave succeeds.
  ''' </summary>
  Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

    Dim isOK As Boolean = True

    With _cfg.Fields

      If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub

      If _cfg.DataBinder.Main_PreSave() Then

        Dim result As Boolean = _cfg.DataBinder.Main_Save()
        If result And isOK Then
          ' Close-on-save sets an OK dialog result. Otherwise, unless reset-on-save is set, the
          ' screen is re-initialised with the saved record's ID so that it reloads that record.
          If _cfg.IsCloseOnSave Then
            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
          ElseIf Not _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.SpawnParameters.TaxDependentExpenseID = .TaxDependentExpenseID
            _cfg.Refresh()
          End If
        End If

        ' Reset-on-save re-initialises and refreshes without copying the record ID into
        ' SpawnParameters.
        If result And isOK AndAlso _cfg.IsResetOnSave Then
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If

      End If

    End With

  End Sub

#End Region

#Region "MAIN - Cancel Button"

  ''' <summary>
  ''' Closes with a Cancel result without checking IsDirty.
  ''' </summary>
  Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

    With _cfg.Fields

      _cfg.DialogForm.DialogResult = DialogResult.Cancel
      _cfg.DialogForm.Close()

    End With
  End Sub

#End Region

#Region "MAIN - Delete Button"

  ''' <summary>
  ''' Deletes only after a Yes confirmation, and sets an OK result only when DataBinder.Delete
  ''' reports success.
  ''' </summary>
  Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)

    With _cfg.Fields

      If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
        If _cfg.DataBinder.Delete() Then
          _cfg.DialogForm.DialogResult = DialogResult.OK
        End If
      End If

    End With
  End Sub

#End Region

#End Region

End Class
End Namespace
