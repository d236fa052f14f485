' Drives an IRA account editor screen, reacting to key presses, grid button clicks, combo changes
' and the save and cancel buttons, and deciding which controls are enabled, disabled or hidden.
' GetState takes a State snapshot from the configuration's fields, and RefreshState and
' RefreshState_Grid use it to reset each control's state permission and then apply restrictions.
' Main_RefreshControlPermissions sets modal permissions separately, based on the data binder's
' dirty flag. Contribution dialogs open through App.MainForm.OpenDialog, and the screen reloads
' afterwards only in ways that keep unsaved edits. Several handlers send failures to
' SetAbortAndClose, and their Finally blocks then raise MainForm.ScreenCriticalError.
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Layout.Screens.CustomScreen
Imports System.Windows.Forms
Imports TELRAREL.Common.DTOs
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports Security = RalnoRo.WinForms.Security

Namespace TaxReturn_IRAAccount.Editor

    ''' <summary>
    ''' Holds no data of its own apart from the last State snapshot and a dirty flag; everything
    ''' else is read through the Configuration passed in.
    ''' </summary>
    Public Class BusinessLogic

#Region "Constructors"
        ''' <summary>
        ''' Every other member reaches fields, the data binder, the dialog form and spawn parameters
        ''' through this config, so it must not be Nothing.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
#End Region

#Region "Private Properties"
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Set only by RefreshState, so CurrentState stays Nothing until RefreshState has run once.
        ''' </summary>
        Private _currentState As State
        ''' <summary>
        ''' Last dirty flag seen by Main_RefreshControlPermissions; it starts False, so the modal
        ''' permissions of the combo, add button and edit column are rewritten only when the
        ''' binder's flag differs from it.
        ''' </summary>
        Private MainTab_IsDirty As Boolean
#End Region

#Region " Shared Properties "
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property
#End Region

#Region "Spawn Events"
        ''' <summary>
        ''' Opens the contribution editor for the current TaxReturnID, then reloads this screen
        ''' unless it holds unsaved edits.
        ''' </summary>
        Public Sub MAIN_ADDTAXIRACONTRIBUTIONBUTTON_Click(sender As Object, e As System.EventArgs)

            With _cfg.Fields

                Dim spawnParams As New TaxIRAContribution.Editor.SpawnParameters
                spawnParams.TaxReturnID = _cfg.Fields.TaxReturnID
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(TaxIRAContribution.Editor.Configuration), spawnParams)

                ' When the binder is dirty no refresh runs, so the edits stay on screen and the
                ' grid is not reloaded.
                If Not _cfg.DataBinder.IsDirty Then
                    ' Refreshes when the dialog was not cancelled, or when it was cancelled but
                    ' reports row-version validation.
                    If (result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation) Then
                        _cfg.Refresh()
                    End If
                End If

            End With

        End Sub
#End Region

#Region "Standard Events"
        ''' <summary>
        ''' F7 and F8 move focus backward and forward, F12 and F11 only highlight the buttons, and
        ''' Alt+S or Alt+C act only when the button's current permission is Enabled.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If (e.KeyCode = Keys.F7) Then 'Shift + Ctrl + Tab
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf (e.KeyCode = Keys.F8) Then 'Ctrl + Tab
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf (e.KeyCode = Keys.F12) Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf (e.Alt And e.KeyCode = Keys.S) Then
                        If (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled) Then
                            .Fields.MainSaveButton.Select()
                            ' Sender and args are Nothing; MainSaveButton_Click checks the
                            ' permission again before doing anything.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf (e.KeyCode = Keys.F11) Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf (e.Alt And e.KeyCode = Keys.C) Then
                        If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled) Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs after either catch has flagged the screen, so the critical-error handling
                ' happens once, whichever exception type was thrown.
                If (_cfg.IsAbortAndClose) Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Initialises the grid on first use and recomputes its visibility. It reloads rows only
        ''' while the screen is not yet initialised, the grid is dirty, or Grid_DATA reports invalid
        ''' data, and it then enables the grid through its dependency permission.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)
            If (Not _cfg.Fields.Grid.IsInitialised) Then
                _cfg.Fields.Grid.Initialise()
            End If
            _cfg.BusinessLogic.RefreshState_Grid()
            If (Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid()) Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
            End If

        End Sub

        ''' <summary>
        ''' Builds a fresh State that is not stored in _currentState. The reset clears any earlier
        ''' Hidden, so the grid shows again once contributions exist.
        ''' </summary>
        Public Sub RefreshState_Grid()
            Try
                With _cfg.Fields
                    Dim gridState As State = GetState()

                    .Grid.ControlPermissions.ResetState()

                    If (gridState.HasNoTaxIRAContribution) Then
                        .Grid.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region "Grid Column Events"

        ''' <summary>
        ''' Only the edit-contribution button name is handled; any other name, or a row without a
        ''' TaxIRAContributionID, does nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            'Note: this really could be named "DoButtonAction"
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_EDITTAXIRACONTRIBUTIONBUTTON"
                        Dim spawnParams As ISpawnParameters
                        Dim result As ScreenResult
                        If row.Value(Fields.Grid_Columns.TaxIRAContributionID) IsNot Nothing Then
                            spawnParams = New TaxIRAContribution.Editor.SpawnParameters() With {.TaxIRAContributionID = CType(row.Value(Fields.Grid_Columns.TaxIRAContributionID), Integer?)}
                            result = App.MainForm.OpenDialog(GetType(TaxIRAContribution.Editor.Configuration), spawnParams)
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                                ' With unsaved edits only the grid rows reload, so the rest of the
                                ' screen keeps its values; otherwise the whole screen refreshes.
                                If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_Grid() Else _cfg.Refresh()
                            End If
                        End If
                End Select
            End With
        End Sub

        ''' <summary>
        ''' A double-click acts like the edit button when that button is Enabled, or when it is
        ''' Disabled but is neither a data action nor modal.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

            With _cfg.Fields
                If (Fields.Grid_Columns.EditTaxIRAContributionButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled OrElse (Fields.Grid_Columns.EditTaxIRAContributionButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Disabled AndAlso Not Fields.Grid_Columns.EditTaxIRAContributionButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditTaxIRAContributionButton.ControlPermissions.IsModal)) Then
                    Grid_ButtonClick(sender, "GRID_EDITTAXIRACONTRIBUTIONBUTTON", row)
                End If
            End With

        End Sub

#End Region

#Region "Field Events"

        ''' <summary>
        ''' Marks the screen dirty before recomputing permissions. ExternalEvent is passed, so the
        ''' combo's own modal permission is not changed; only KeyPress and ComboSelection set it.
        ''' </summary>
        Public Sub IRAAccountYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.ExternalEvent)
                    ' RefreshScreen
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Example: the first call after an edit has isDirty True and MainTab_IsDirty False, so the
        ''' add button becomes Hidden, the edit column becomes Disabled and Save becomes Enabled.
        ''' Returning to clean sets both to Enabled and hides Save. The Save, Cancel and grid lines
        ''' below run on every call.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(Optional userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional gridName As String = Nothing)
            With _cfg.Fields
                Dim optionEnabledPermission As Security.PermissionType
                Dim optionDisabledPermission As Security.PermissionType
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                ' Never changed in this method, so Save visibility depends only on isDirty.
                Dim optionNew As Boolean = True
                If (isDirty <> MainTab_IsDirty) Then
                    MainTab_IsDirty = isDirty
                    If (isDirty) Then
                        optionEnabledPermission = Security.PermissionType.Disabled
                        optionDisabledPermission = Security.PermissionType.Hidden
                    Else
                        optionEnabledPermission = Security.PermissionType.Enabled
                        optionDisabledPermission = Security.PermissionType.Enabled
                    End If

                    If (userInteractionType = UserInteractionType.KeyPress) Then
                        .IRAAccountYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = optionEnabledPermission
                    ElseIf userInteractionType = UserInteractionType.ComboSelection Then
                        .IRAAccountYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = optionEnabledPermission
                    End If
                    .Main_AddTaxIRAContributionButton.ControlPermissions.ModalPermissionType = optionDisabledPermission
                    Fields.Grid_Columns.EditTaxIRAContributionButton.ControlPermissions.ModalPermissionType = optionEnabledPermission
                End If

                If isDirty AndAlso optionNew Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
                End If
                If Not isDirty Then
                    ' Clean screens show the button's default caption; dirty ones show Cancel with
                    ' an Alt+C mnemonic, which KeyDown also handles.
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled

                .Grid.ApplyPermissionType()
            End With
        End Sub

#End Region

#Region "Control State/Permission Logic"

        ''' <summary>
        ''' Argument order matters. The first two say whether TaxReturnID is missing or present,
        ''' then come the HasTaxIRAContribution check, then the yes/no answer, then nationality and
        ''' final status. For example, a selected row whose ISYES is True gives False for the answer
        ''' argument, and no selection gives True.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Not .TaxReturnID.HasValue,
                                 .TaxReturnID.HasValue,
                                 GeneralHelpers.ExactMatch(.HasTaxIRAContribution, False),
                                 (Not .IRAAccountYNAnswerIDComboBox.SelectedValue.HasValue OrElse GeneralHelpers.ExactMatch(.IRAAccountYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True) = False),
                                 GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
                                 GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))
            End With
        End Function

        ''' <summary>
        ''' Stores the snapshot in _currentState, then resets the combo, add button and Save. Each
        ''' rule can only add a Disabled or Hidden state, so several true conditions on one control
        ''' agree and their order does not change the outcome.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    .MainSaveButton.ControlPermissions.ResetState()
                    .IRAAccountYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .Main_AddTaxIRAContributionButton.ControlPermissions.ResetState()

                    If (_currentState.IsNotValidNationality) Then
                        .IRAAccountYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    End If
                    If (_currentState.TaxReturnStatusID_IsFinal) Then
                        .IRAAccountYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    End If

                    If (_currentState.IsNotValidNationality) Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    End If
                    If (_currentState.TaxReturnStatusID_IsFinal) Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    End If

                    ' The add button hides when the answer is not yes, the nationality is invalid
                    ' or the return is final; the combo and Save are only disabled, so they stay
                    ' visible.
                    If (_currentState.IRAAccountYNAnswerID_IsNotYes) Then
                        .Main_AddTaxIRAContributionButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    End If
                    If (_currentState.IsNotValidNationality) Then
                        .Main_AddTaxIRAContributionButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    End If
                    If (_currentState.TaxReturnStatusID_IsFinal) Then
                        .Main_AddTaxIRAContributionButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    End If

                    ' Applied only after every rule has set its state, so each control changes at
                    ' most once per refresh.
                    .IRAAccountYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .Main_AddTaxIRAContributionButton.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub

#End Region

#Region " Screen Level Buttons "

        ''' <summary>
        ''' Save passes through three gates in order: an Enabled permission, the binder's
        ''' Main_PreSave, then the custom Main_PreSave. Any gate that fails ends the click without
        ''' saving.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)
            Dim closeForm As Boolean = True
            With _cfg.Fields
                If (.MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Enabled) Then
                    Exit Sub
                End If
                If Not (_cfg.DataBinder.Main_PreSave()) Then
                    Exit Sub
                End If

                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                    If Not (_cfg.CustomMethodResult.Success) Then
                        If (_cfg.CustomMethodResult.HasMessage) Then
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        End If
                        Exit Sub
                    End If
                Catch ex As Exception
                    ' A custom method that throws is logged and shown to the user, and the save is
                    ' abandoned rather than the screen being aborted.
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
                    Exit Sub
                End Try

                ' closeForm is always True here, so both blocks below depend only on whether
                ' Main_Save succeeded.
                Dim result = _cfg.DataBinder.Main_Save()
                If (result And closeForm) Then
                    ' Close-on-save returns OK to the caller. Otherwise, unless reset-on-save
                    ' applies, the screen reinitialises with the saved TaxReturnID copied into its
                    ' spawn parameters.
                    If (_cfg.IsCloseOnSave) Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    Else
                        If Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                            _cfg.Refresh()
                        End If
                    End If
                End If

                If (result And closeForm) Then
                    ' Reset-on-save reinitialises and refreshes without copying the TaxReturnID
                    ' into the spawn parameters.
                    If (_cfg.IsResetOnSave) Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Closes straight away with Cancel and does not check for unsaved edits.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)
            With _cfg
                .DialogForm.DialogResult = DialogResult.Cancel
                .DialogForm.Close()
            End With
        End Sub

#End Region

    End Class
End Namespace
