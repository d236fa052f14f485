' Drives the tax return's state-filing editor screen: it reacts to the yes/no combo, grid buttons,
' shortcut keys and save/cancel, and works out which controls are enabled, disabled or hidden.
' Permissions come from two layers: Main_RefreshControlPermissions sets modal types from the data
' binder's dirty flag, while RefreshState and RefreshState_Grid reset and then set state types
' from the GetState snapshot. An edit goes through the combo handler, which marks the binder dirty
' and reruns both layers. Saving runs the custom pre-save step, then the binder save, then closes
' or reloads the screen.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Interfaces
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Reporting

Namespace TaxReturn_StateFiling.Editor

  Public Class BusinessLogic
#Region " Constructors "
    ''' <summary>
    ''' Screen configuration that holds the fields, data binder, dialog form and the flags read and
    ''' written below.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

#End Region
#Region "Screen State"

    ''' <summary>
    ''' Its backing field _currentState is only assigned in RefreshState, so it holds the snapshot
    ''' from the last RefreshState call.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State

#End Region
#Region "Screen Events"

    Public Sub MAIN_ADDTAXSTATEFILINGBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      Dim fld = _cfg.Fields

      Dim r As RalnoRo.WinForms.Layout.Screens.ScreenResult

      ' Opens the child editor modally for a new filing under this tax return; the call returns
      ' only after the dialog closes.
      r = App.MainForm.OpenDialog(GetType(Screens.TaxStateFiling.Editor.Configuration), New Screens.TaxStateFiling.Editor.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID})

      ' Reloading a dirty screen would throw away the user's unsaved edits, so a refresh happens
      ' only when the binder is clean.
      If _cfg.DataBinder.IsDirty = False Then
        ' A cancelled dialog normally changed nothing, but a row-version validation result still
        ' forces a reload.
        If r.Result <> DialogResult.Cancel OrElse r.HasRowVersionValidation Then
          _cfg.Refresh()
        End If
      End If
    End Sub

    Sub KeyDown(ByVal e As KeyEventArgs)
      Try
        With _cfg
          ' List of shortcut keys: '
          If e.KeyCode = Keys.F7 Then
            ' F7 and F8 both move focus away from the active control and differ only in the
            ' Boolean passed.
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
            Exit Sub
          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
            Exit Sub
          ElseIf e.KeyCode = Keys.F12 Then
            _cfg.Fields.MainSaveButton.Highlight()
            Exit Sub
          ElseIf e.Alt And e.KeyCode = Keys.S Then
            ' Alt+S saves only while the save button is enabled, which mirrors what a mouse click
            ' could do.
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.MainSaveButton.Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()
            Exit Sub
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If
        End With
      Catch ex As ScreenDataException
        ' Either catch marks the screen for abort; the Finally block then reports the critical
        ' error once.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

#Region " Grids "
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
      Dim fld = _cfg.Fields

      Select Case buttonName
        ' DATA ACTION '
        Case "GRID_" & "EDITTAXSTATEFILINGBUTTON"
          Dim tempIDvalue = row.Value(Fields.Grid_Columns.TaxStateFilingID)
          ' A row without a filing ID opens nothing.
          If tempIDvalue IsNot Nothing Then
            Dim r As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Main.Screens.TaxStateFiling.Editor.Configuration), New Screens.TaxStateFiling.Editor.SpawnParameters With {.TaxStateFilingID = tempIDvalue})
            ' Same rule as the add button: reload unless the dialog was cancelled without a
            ' row-version validation.
            If r.Result <> DialogResult.Cancel OrElse r.HasRowVersionValidation Then _cfg.Refresh()
          End If
      End Select
    End Sub

    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
      Dim fld = _cfg.Fields
      ' A double-click acts like the edit button when that button is enabled, or when it is
      ' disabled but is neither a data action nor modal.
      If Fields.Grid_Columns.EditTaxStateFilingButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.Grid_Columns.EditTaxStateFilingButton.ControlPermissions.CurrentPermissionType = PermissionType.Disabled AndAlso Not Fields.Grid_Columns.EditTaxStateFilingButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditTaxStateFilingButton.ControlPermissions.IsModal) Then
        Grid_ButtonClick(sender, "GRID_EDITTAXSTATEFILINGBUTTON", row)
      End If
    End Sub

#End Region

#End Region

#Region "Screen Control Events"

#Region "Main Tab"

    Public Sub StateFilingYNAnswerIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
      Try
        Dim fld = _cfg.Fields
        ' Changing the yes/no answer counts as an unsaved edit, which is what shows the save
        ' button and hides the add button.
        _cfg.DataBinder.IsDirty = True
        ' Runs the dirty-dependent layer first, then the state layer, which reads the new combo
        ' value through GetState.
        Main_RefreshControlPermissions(UserInteractionType.User)
        RefreshState()
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub


    ' Screen Refresh Methods (on this tab) '
    Public Sub RefreshGrids_MainTab(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing)
      ' The grid is initialised lazily on its first refresh.
      If _cfg.Fields.Grid.IsInitialised = False Then _cfg.Fields.Grid.Initialise()
      _cfg.BusinessLogic.RefreshState_Grid()
      ' Data is reloaded only on first load, when the grid is flagged dirty, or when its cached
      ' data is no longer valid; otherwise just the state is reapplied.
      If _cfg.IsInitialised = False OrElse _cfg.Fields.Grid.IsDirty OrElse Grid_DATA.IsValid = False Then
        _cfg.DataBinder.Refresh_Grid()
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      End If
    End Sub

    Public Sub RefreshState_Grid()
      Try
        Dim fld = _cfg.Fields

        'Set the state variables'
        Dim state = GetState()

        'Clear the state dependent control permissions'
        fld.Grid.ControlPermissions.ResetState()

        'Grid State: 
        'Reflect changes in control state here'
        If state.StateFilingYNAnswerID_IsNo Then fld.Grid.ControlPermissions.StatePermissionType = PermissionType.HideAndDisable
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

#End Region

#End Region

#Region "Screen Control Permissions"

#Region "Control Dependent"

    Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)
      ' A Static local keeps its value between calls and starts False, so the modal block below
      ' runs only when the dirty flag has changed since the last run; a first call on a clean
      ' screen skips it.
      Static priorIsDirty As Boolean

      'Object Setting + State Assignment: '
      Dim fld = _cfg.Fields

      'Default Permissions + States: '
      Dim isDirty = _cfg.DataBinder.IsDirty

      'Application Access Permission + State Assignments: '
      Dim isInitialised = True

      If isDirty <> priorIsDirty Then
        priorIsDirty = isDirty
        Dim modalisDirtyDependentPermissionType As PermissionType
        Dim modalisDirtyDependentPermissionTypeInverse As PermissionType
        If isDirty Then
          modalisDirtyDependentPermissionType = PermissionType.Disabled
          modalisDirtyDependentPermissionTypeInverse = PermissionType.HideAndDisable
        Else
          modalisDirtyDependentPermissionType = PermissionType.Enabled
          modalisDirtyDependentPermissionTypeInverse = PermissionType.Enabled
        End If

        ' Modal disable or hide buttons, toggle boxes etc. that can't be modified when IsDirty or needs to be available in IsDirty' 
        Select Case userInteractionType
          Case UserInteractionType.User
          Case UserInteractionType.Form
            fld.StateFilingYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalisDirtyDependentPermissionType
          Case UserInteractionType.System
            fld.StateFilingYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalisDirtyDependentPermissionType
          Case Else
        End Select

        ' While dirty, the add button is hidden, but the grid's edit button is only disabled.
        fld.Main_AddTaxStateFilingButton.ControlPermissions.ModalPermissionType = modalisDirtyDependentPermissionTypeInverse

        Fields.Grid_Columns.EditTaxStateFilingButton.ControlPermissions.ModalPermissionType = modalisDirtyDependentPermissionType

      End If

      ' isInitialised is always True here, so the save button shows exactly when there are unsaved
      ' edits.
      If isDirty AndAlso isInitialised Then
        fld.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        fld.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.HideAndDisable
      End If

      ' IsDirty '
      If isDirty = False Then
        ' When the screen is clean, the cancel button goes back to its default caption; when
        ' dirty, it reads "&Cancel".
        fld.MainCancelButton.ResetCaption()
      Else
        fld.MainCancelButton.Caption = "&Cancel"
      End If
      fld.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

      'Apply Permission Type'
      fld.Grid.ApplyPermissionType()

    End Sub
#End Region
#Region "Screen State"

    Protected Function GetState() As State
      Dim fld = _cfg.Fields
      ' Builds the snapshot from: no TaxReturnID, has TaxReturnID, invalid nationality, answer No,
      ' final status, and VersionNo exactly 1. The answer counts as No when nothing is selected or
      ' the selected row's ISNO column is True. For example, an empty combo hides the grid and the
      ' add button.
      Return New State(Not fld.TaxReturnID.HasValue, fld.TaxReturnID.HasValue, ExactMatch(fld.IsNotValidNationality, True), (fld.StateFilingYNAnswerIDComboBox.SelectedValue Is Nothing OrElse ExactMatch(fld.StateFilingYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISNO), True)), ExactMatch(fld.TaxReturnStatusID_IsFinal, True), ExactMatch(fld.VersionNo, 1))
    End Function

    Public Sub RefreshState()
      Try
        Dim fld = _cfg.Fields

        ' Reset-then-set: clearing the state types first means a condition that no longer holds
        ' stops restricting its control.
        _currentState = GetState()

        'Clear state dependent control permissions'
        fld.MainSaveButton.ControlPermissions.ResetState()
        fld.StateFilingYNAnswerIDComboBox.ControlPermissions.ResetState()
        fld.Main_AddTaxStateFilingButton.ControlPermissions.ResetState()

        'Main State: 
        'Reflect changes in control state here'
        If CurrentState.IsNotValidNationality Then fld.StateFilingYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

        If CurrentState.TaxReturnStatusID_IsFinal Then fld.StateFilingYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If CurrentState.VersionNoEquals1 Then fld.StateFilingYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

        'Main State: 
        'Reflect changes in control state here'
        If CurrentState.IsNotValidNationality Then fld.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

        If CurrentState.TaxReturnStatusID_IsFinal Then fld.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If CurrentState.VersionNoEquals1 Then fld.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

        'Main State: 
        'Reflect changes in control state here'
        If CurrentState.IsNotValidNationality Then fld.Main_AddTaxStateFilingButton.ControlPermissions.StatePermissionType = PermissionType.HideAndDisable
        ' The add button also hides when the answer is No, which the combo and save button ignore.
        If CurrentState.StateFilingYNAnswerID_IsNo Then fld.Main_AddTaxStateFilingButton.ControlPermissions.StatePermissionType = PermissionType.HideAndDisable

        If CurrentState.TaxReturnStatusID_IsFinal Then fld.Main_AddTaxStateFilingButton.ControlPermissions.StatePermissionType = PermissionType.HideAndDisable
        If CurrentState.VersionNoEquals1 Then fld.Main_AddTaxStateFilingButton.ControlPermissions.StatePermissionType = PermissionType.HideAndDisable


        ' Apply Permission Types '
        fld.StateFilingYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        fld.Main_AddTaxStateFilingButton.ControlPermissions.ApplyPermissionType()

        fld.MainSaveButton.ControlPermissions.ApplyPermissionType()

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
      End Try

    End Sub

#End Region

#End Region

#Region "Screen Main Methods"

#Region " Save "

    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      Dim f = _cfg.Fields
      ' Always True here, so a successful save always goes on to close or reload.
      Dim isParentTransaction As Boolean = True


      ' Both the button's permission and the binder's own pre-save check must pass before any
      ' custom logic runs.
      If f.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave Then

        Try
          ' A failed custom result stops the save, showing its message if it has one.
          _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
          If _cfg.CustomMethodResult.Success = False Then
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            Exit Sub
          End If
        Catch ex As Exception
          ' A throwing custom step is logged and shown to the user, and the save is abandoned.
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
          Exit Sub
        End Try

        Dim result = _cfg.DataBinder.Main_Save

        If result = True And isParentTransaction Then
          ' Close-on-save wins; otherwise, unless reset-on-save applies, the screen reloads for
          ' the saved TaxReturnID.
          If _cfg.IsCloseOnSave Then
            _cfg.DialogForm.DialogResult = DialogResult.OK
          Else
            If _cfg.IsResetOnSave = False Then
              _cfg.IsInitialised = False
              _cfg.SpawnParameters.TaxReturnID = f.TaxReturnID
              _cfg.Refresh()
            End If
          End If
        End If

        If result = True And isParentTransaction Then
          ' Reset-on-save reloads without passing the saved TaxReturnID back into the spawn
          ' parameters.
          If (_cfg.IsResetOnSave) Then
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If
        End If
      End If
    End Sub

#End Region

    Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Dim fld = _cfg.Fields
      ' Setting the result first lets the caller see Cancel and skip its refresh unless a
      ' row-version validation is reported.
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
      _cfg.DialogForm.Close()
    End Sub

#End Region

  End Class
End Namespace
