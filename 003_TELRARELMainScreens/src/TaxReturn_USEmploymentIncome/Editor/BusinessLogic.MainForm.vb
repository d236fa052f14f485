' Handles user input on an editor screen: shortcut keys, a grid of stock-option rows opened in a
' child editor dialog, three linked yes/no combo boxes, and the save and cancel buttons. Each
' combo change marks the data binder dirty, then calls Main_RefreshControlPermissions, which
' reacts to changes in the dirty flag, and then RefreshState, which rebuilds a State snapshot
' through GetState and locks controls from it. Modal permissions follow the dirty flag and state
' permissions follow the answers and record status; ApplyPermissionType is called once both are
' set. Most handlers send exceptions to _cfg.SetAbortAndClose and show the critical-error screen
' once that flag is raised.
Namespace TaxReturn_USEmploymentIncome.Editor
Partial Public Class BusinessLogic
  ''' <summary>
  ''' F7 and F8 move focus backward and forward from the active control. F12 and F11 only highlight
  ''' save and cancel, while Alt+S and Alt+C run their click handlers, and only when that button
  ''' currently has Write permission. Because = binds tighter than And in VB, e.Alt And e.KeyCode =
  ''' Keys.S tests Alt together with the S key.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg
        If e.KeyCode = Keys.F7 Then
          .SelectNextControl(.Screen.ActiveControl, False)
        ElseIf e.KeyCode = Keys.F8 Then
          .SelectNextControl(.Screen.ActiveControl, True)
        ElseIf e.KeyCode = Keys.F12 Then
          .Fields.MainSaveButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Keys.S Then
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write Then
            .Fields.MainSaveButton.Select()
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
        ElseIf e.KeyCode = Keys.F11 Then
          .Fields.MainCancelButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Keys.C Then
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End If

      End With
    Catch ex As TELRAREL.Common.Structures.ScreenDataException
      ' A ScreenDataException carries a parameter text and a user-facing message, and both are
      ' passed on; any other exception is recorded without them.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' This runs after either catch, and also when no exception occurred, so a raised abort flag
      ' always reaches the critical-error screen.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub
#Region " Grid - Main Dataset "

#Region " RefreshGrids, RefreshState and RowDoubleClick "

  ''' <summary>
  ''' Initialises the grid on first use and reapplies its state permission before deciding whether
  ''' to reload. Data is reloaded only when the configuration is not initialised, the grid is dirty
  ''' or Grid_DATA fails validation, so clearing IsInitialised, as MainSaveButton_Click does, forces
  ''' a reload here.
  ''' </summary>
  Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
    If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
    _cfg.BusinessLogic.RefreshState_Grid()

    If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
      _cfg.DataBinder.Refresh_Grid()
      ' The Write dependency permission is set only together with a reload.
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
    End If
  End Sub

  Public Sub RefreshState_Grid()
    Try
      With _cfg.Fields
        Dim gridState = GetState()
        ' State permission is reset before the flag is tested, so each call sets it from the
        ' current State alone.
        .Grid.ControlPermissions.ResetState()
        If gridState.HasNoTaxEmploymentStockOption_US Then .Grid.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
      End With
    Catch ex As TELRAREL.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

#Region " Grid - Custom Buttons "

  Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      Select Case buttonName
        Case "GRID_EDITTAXEMPLOYMENTSTOCKOPTION_USBUTTON"
          ' A row with no TaxEmploymentStockOptionID has nothing to edit, so no dialog opens and
          ' no refresh follows.
          If row.Value(Fields.Grid_Columns.TaxEmploymentStockOptionID) Is Nothing Then Exit Select
          ' The child editor opens for the row's ID. A reload follows when the dialog was not
          ' cancelled, or when it was cancelled but reports row-version validation.
          Dim dr As RalnoRo.WinForms.Layout.Screens.ScreenResult = Base.App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxEmploymentStockOption_US.Editor.Configuration), New TELRAREL.Main.Screens.TaxEmploymentStockOption_US.Editor.SpawnParameters With {
            .TaxEmploymentStockOptionID = row.Value(Fields.Grid_Columns.TaxEmploymentStockOptionID)
          })
          ' With unsaved answers only the grid is reloaded, so they are kept.
          If dr.Result <> DialogResult.Cancel OrElse dr.HasRowVersionValidation Then
            If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_Grid() Else _cfg.Refresh()
          End If
      End Select
    End With
  End Sub

  ''' <summary>
  ''' Double-click reuses the edit button's handler. It is allowed only when that column button has
  ''' Write permission, or has Read permission while IsDataAction and ControlPermissions.IsModal are
  ''' both false. Main_RefreshControlPermissions drops the button to Read once data is dirty, so
  ''' this check decides whether editing is still possible then.
  ''' </summary>
  Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      If Fields.Grid_Columns.EditTaxEmploymentStockOption_USButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write OrElse (Fields.Grid_Columns.EditTaxEmploymentStockOption_USButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read AndAlso (Not Fields.Grid_Columns.EditTaxEmploymentStockOption_USButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditTaxEmploymentStockOption_USButton.ControlPermissions.IsModal)) Then
        Grid_ButtonClick(sender, "GRID_EDITTAXEMPLOYMENTSTOCKOPTION_USBUTTON", row)
      End If
    End With
  End Sub

#End Region

#End Region

#Region " ComboBox / CheckBox choice events. "

  ''' <summary>
  ''' Changing the file answer touches no other combo. It marks the data dirty, refreshes the
  ''' dirty-driven permissions as a Data interaction, and then re-evaluates the State rules, in that
  ''' order.
  ''' </summary>
  Public Sub USEmploymentStockOptionFileYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Data)
        RefreshState()
      End With
    Catch ex As TELRAREL.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub USEmploymentStockOptionYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        ' The two tests cover both cases, so the file answer is cleared on every change to this
        ' answer, whether a value was chosen or removed, and a stale answer below it is never
        ' kept.
        If Not .USEmploymentStockOptionYNAnswerIDComboBox.SelectedValue.HasValue Then .USEmploymentStockOptionFileYNAnswerIDComboBox.SelectedValue = Nothing
        If .USEmploymentStockOptionYNAnswerIDComboBox.SelectedValue.HasValue Then .USEmploymentStockOptionFileYNAnswerIDComboBox.SelectedValue = Nothing

        ' IsDirty must be set before Main_RefreshControlPermissions, because that method reads it
        ' to lock the add and edit buttons and to enable save.
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Data)
        RefreshState()
      End With
    Catch ex As TELRAREL.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub USEmploymentYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        ' As with the stock-option answer, both branches clear the dependent combo, so any change
        ' here empties the stock-option answer one level down.
        If Not .USEmploymentYNAnswerIDComboBox.SelectedValue.HasValue Then .USEmploymentStockOptionYNAnswerIDComboBox.SelectedValue = Nothing
        If .USEmploymentYNAnswerIDComboBox.SelectedValue.HasValue Then .USEmploymentStockOptionYNAnswerIDComboBox.SelectedValue = Nothing

        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Data)
        RefreshState()
      End With
    Catch ex As TELRAREL.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

#Region " RefreshState and MainSave and Cancel "

  ''' <summary>
  ''' Holds the dirty flag seen by the last Main_RefreshControlPermissions call. It starts False, so
  ''' a first call on clean data leaves the combo, add and edit permissions untouched.
  ''' </summary>
  Dim _previousIsDirty As Boolean

#Region "Main_RefreshControlPermissions"

  ''' <summary>
  ''' Combo, add-button and edit-column permissions are rewritten only when the dirty flag differs
  ''' from _previousIsDirty. Save and cancel are recomputed on every call, and gridName is not read.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
    With _cfg.Fields
      Dim dirty As Boolean = _cfg.DataBinder.IsDirty
      Dim isvalid As Boolean = True

      If dirty <> _previousIsDirty Then
        _previousIsDirty = dirty
        Dim comboBoxPermission As RalnoRo.WinForms.Security.PermissionType
        Dim addButtonPermission As RalnoRo.WinForms.Security.PermissionType
        ' Dirty data makes the combos and the edit column Read and the add button Disabled, so a
        ' new stock option cannot be added over unsaved answers; clean data gives Write to all of
        ' them.
        If dirty Then
          comboBoxPermission = RalnoRo.WinForms.Security.PermissionType.Read
          addButtonPermission = RalnoRo.WinForms.Security.PermissionType.Disabled
        Else
          comboBoxPermission = RalnoRo.WinForms.Security.PermissionType.Write
          addButtonPermission = RalnoRo.WinForms.Security.PermissionType.Write
        End If
        ' Modal and Grid interactions apply the combo permission, while a Data interaction, which
        ' the combo handlers use, leaves the combos editable. Because _previousIsDirty is already
        ' updated, a later Modal or Grid call with the same dirty value will not apply it either.
        If userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Modal Then
          .USEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = comboBoxPermission
          .USEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = comboBoxPermission
          .USEmploymentYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = comboBoxPermission
        ElseIf userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Data Then
        ElseIf userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Grid Then
          .USEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = comboBoxPermission
          .USEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = comboBoxPermission
          .USEmploymentYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = comboBoxPermission
        End If
        .Main_AddTaxEmploymentStockOption_USButton.ControlPermissions.ModalPermissionType = addButtonPermission
        Fields.Grid_Columns.EditTaxEmploymentStockOption_USButton.ControlPermissions.ModalPermissionType = comboBoxPermission
      End If

      ' isvalid is never set to false here, so save gets Write exactly when the data is dirty.
      If dirty AndAlso isvalid Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
      End If

      If Not dirty Then
        .MainCancelButton.ResetCaption()
      Else
        ' The ampersand makes C the mnemonic, matching the Alt+C handling in KeyDown; when the
        ' data is clean the button gets its default caption back.
        .MainCancelButton.Caption = "&Cancel"
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Write

      .Grid.ApplyPermissionType()
    End With
  End Sub

#End Region

#Region "RefreshState and GetState"

  ''' <summary>
  ''' Builds a snapshot from nine flags passed by position, so their order must match State's
  ''' constructor. Each combo flag is true when nothing is selected or when the selected answer
  ''' row's ISNO or ISYES column is not exactly True, and OrElse means SelectedDataRow is read only
  ''' when a value is selected. For example, a stock-option answer of Yes gives False for its flag,
  ''' and an empty combo gives True.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Dim s As New State( _
                         .TaxReturnID Is Nothing,
        .TaxReturnID IsNot Nothing,
        TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.HasTaxEmploymentStockOption_US, False),
        TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
        TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True),
        .USEmploymentStockOptionFileYNAnswerIDComboBox.SelectedValue Is Nothing OrElse Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.USEmploymentStockOptionFileYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISNO), True),
        .USEmploymentStockOptionYNAnswerIDComboBox.SelectedValue Is Nothing OrElse Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.USEmploymentStockOptionYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISYES), True),
        .USEmploymentYNAnswerIDComboBox.SelectedValue Is Nothing OrElse Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.USEmploymentYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISYES), True),
        TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.VersionNo, 1))
      Return s
    End With
  End Function

  Private _currentState As State
  ''' <summary>
  ''' Stores the snapshot in _currentState, resets state permissions on five controls, then applies
  ''' rules in which several conditions write the same value, so any one true condition locks the
  ''' control.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields

        _currentState = GetState()
        .MainSaveButton.ControlPermissions.ResetState()
        .USEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.ResetState()
        .USEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.ResetState()
        .USEmploymentYNAnswerIDComboBox.ControlPermissions.ResetState()
        .Main_AddTaxEmploymentStockOption_USButton.ControlPermissions.ResetState()

        ' The file answer is locked to Read for an invalid nationality, a final return, or a
        ' stock-option answer that is not Yes, including an empty one.
        If _currentState.IsNotValidNationality Then .USEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
        If _currentState.TaxReturnStatusID_IsFinal Then .USEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
        If _currentState.USEmploymentStockOptionYNAnswerID_IsNotYes Then .USEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read

        If _currentState.IsNotValidNationality Then .USEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
        If _currentState.TaxReturnStatusID_IsFinal Then .USEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
        If _currentState.USEmploymentYNAnswerID_IsNotYes Then .USEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
        ' The stock-option answer is also locked when VersionNo is exactly 1, even if the
        ' employment answer is Yes.
        If _currentState.VersionNoEquals1 Then .USEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read

        If _currentState.IsNotValidNationality Then .USEmploymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
        If _currentState.TaxReturnStatusID_IsFinal Then .USEmploymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read

        If _currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
        If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read

        ' The add button becomes Disabled rather than Read, and stays disabled unless the file
        ' answer is No. For example, a valid nationality, a non-final return and a file answer of
        ' No leave it at its reset state, while an empty file answer disables it.
        If _currentState.IsNotValidNationality Then .Main_AddTaxEmploymentStockOption_USButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        If _currentState.TaxReturnStatusID_IsFinal Then .Main_AddTaxEmploymentStockOption_USButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        If _currentState.USEmploymentStockOptionFileYNAnswerID_IsNotNo Then .Main_AddTaxEmploymentStockOption_USButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

        ' Apply runs only after every rule is set, so a single call per control reflects the
        ' combined state.
        .USEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .USEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .USEmploymentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .Main_AddTaxEmploymentStockOption_USButton.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

      End With
    Catch ex As TELRAREL.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

#Region "Save Button"

  ''' <summary>
  ''' Acts only while the save button has Write permission, so a disabled or read-only button makes
  ''' both clicks and Alt+S do nothing. Three gates run in order: the data binder's pre-save, the
  ''' custom pre-save result, then Main_Save; a failure or exception in either pre-save step exits
  ''' before anything is saved.
  ''' </summary>
  Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim wasValid As Boolean = True
    With _cfg.Fields

      If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write Then
        If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
        Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
          ' A failed custom check shows its message only when it has one, and exits either way.
          If _cfg.CustomMethodResult.Success = False Then
            If _cfg.CustomMethodResult.HasMessage Then
              RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If
            Exit Sub
          End If
        Catch ex As Exception
          ' An exception from custom code is logged and the save is dropped, without raising the
          ' screen abort flag.
          MainForm.LogCustomMethodException(ex)
          Exit Sub
        End Try

        Dim saved As Boolean = _cfg.DataBinder.Main_Save()

        ' wasValid stays True throughout, so the outcome depends on saved alone.
        If saved And wasValid Then
          If _cfg.IsCloseOnSave Then
            ' Close-on-save stops at the OK result. The reset block below still runs if
            ' IsResetOnSave is also set.
            _cfg.DialogForm.DialogResult = DialogResult.OK
          Else
            If Not _cfg.IsResetOnSave Then
              ' Clearing IsInitialised and copying TaxReturnID into SpawnParameters make Refresh
              ' load the record the fields now hold, and also make RefreshGrids_MainTab reload the
              ' grid.
              _cfg.IsInitialised = False
              _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
              _cfg.Refresh()
            End If
          End If
        End If

        ' Reset-on-save refreshes without updating SpawnParameters, so it uses whatever spawn
        ' parameters are already stored.
        If saved And wasValid AndAlso _cfg.IsResetOnSave Then
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If
      End If
    End With
  End Sub

#End Region

#Region " CancelButton_Click "

  ''' <summary>
  ''' Closes with Cancel at once, with no unsaved-change check. KeyDown's Alt+C reaches this method
  ''' only when cancel has Write permission.
  ''' </summary>
  Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
      _cfg.DialogForm.Close()
    End With
  End Sub

#End Region

#End Region

End Class
End Namespace
