' Runs the editor screen for a tax return's non-US unemployment benefit: a Yes/No answer combo, a
' grid of benefit rows, an add button and a per-row edit button that open the
' TaxUnemploymentBenefit editor as a dialog, and save and cancel buttons. Each refresh builds a
' State snapshot from the current field values in GetState, and RefreshState and RefreshState_Grid
' turn that snapshot into state permissions on the controls. Main_RefreshControlPermissions sets
' modal permissions from the data binder's dirtiness. Most handlers send exceptions to
' SetAbortAndClose and then escalate through MainForm.ScreenCriticalError when the abort flag is
' set.
#Region " Imports "

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security

#End Region

Namespace TaxReturn_NonUSUnemploymentBenefit.Editor

    Public Class BusinessLogic

#Region " Initialisation "

#Region " Declarations "
        ''' <summary>
        ''' Shared screen configuration that every method works through: fields, data binder, dialog
        ''' form, custom methods, spawn parameters and the abort flag.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Snapshot from the last RefreshState call; RefreshState_Grid builds its own local
        ''' snapshot and leaves this one unchanged.
        ''' </summary>
        Private _currentState As State
        ''' <summary>
        ''' Dirtiness seen by the last Main_RefreshControlPermissions call. It starts False, so with
        ''' a clean binder the first call skips the modal block; once a combo change sets the binder
        ''' dirty, the values differ and the block runs.
        ''' </summary>
        Private _isDirty As Boolean

        ''' <summary>
        ''' Holds Nothing until RefreshState has run once.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Only stores the configuration; permissions and state are built later by the refresh
        ''' methods.
        ''' </summary>
        Public Sub New(config As Configuration)
            Me._cfg = config
        End Sub

#End Region

#End Region

#Region " Event Code "

        ''' <summary>
        ''' Opens the benefit editor as a dialog and passes only the tax return ID, not a benefit ID
        ''' as the grid edit path does.
        ''' </summary>
        Public Sub MAIN_ADDTAXUNEMPLOYMENTBENEFITBUTTON_Click(sender As Object, e As System.EventArgs)

            With _cfg.Fields
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(TaxUnemploymentBenefit.Editor.Configuration),
                          New TaxUnemploymentBenefit.Editor.SpawnParameters() With {
                        .TaxReturnID = _cfg.Fields.TaxReturnID
                        })

                ' Reloads only when this screen has no unsaved edits, so a pending combo change is
                ' not discarded. Even then it reloads only when the dialog was not cancelled or it
                ' reported a row-version validation; a dirty screen never reloads, even after OK.
                If _cfg.DataBinder.IsDirty = False Then
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If
                End If
            End With

        End Sub


#Region " KeyDown "

        ''' <summary>
        ''' F7 and F8 move focus relative to the active control and differ only in the Boolean
        ''' passed. F12 and F11 only highlight the save and cancel buttons. Alt+S and Alt+C act like
        ''' clicks, and only while that button's current permission is Enabled.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)

            Try

                With _cfg

                    ' F7
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                        ' F8
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                        ' F12
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                        ' -- alt+s
                    ElseIf e.Alt = True And e.KeyCode = Keys.S Then
                        ' MainSaveButton_Click checks the same permission again, so this check
                        ' only avoids selecting a disabled button.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        ' F11
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                        ' -- alt+c
                    ElseIf e.Alt = True And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            ' CancelButton_Click does no permission check of its own, so this
                            ' check is the only gate on the shortcut.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If

                End With

            Catch ex As Structures.ScreenDataException
                ' A ScreenDataException passes its own message, parameter text and user message;
                ' any other exception passes only itself. Both record the source location and the
                ' method name.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSUnemploymentBenefit\TaxReturn_NonUSUnemploymentBenefit.Editor\BusinessLogic.vb", "KeyDown")
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSUnemploymentBenefit\TaxReturn_NonUSUnemploymentBenefit.Editor\BusinessLogic.vb", "KeyDown")
            Finally
                ' Runs after normal exit or either catch, and escalates whenever the abort flag is
                ' set on the configuration.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region


#Region " RefreshGrids_MainTab "

        ''' <summary>
        ''' Initialises the grid once, then recomputes grid permissions. Data is reloaded only on
        ''' the first load, when the grid is dirty, or when Grid_DATA is not valid, and each reload
        ''' re-enables the grid's dependency permission.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(ByVal sender As Object, ByVal e As EventArgs)

            If _cfg.Fields.Grid.IsInitialised = False Then
                _cfg.Fields.Grid.Initialise()
            End If

            ' Permissions are recomputed before any reload, so they follow the current field
            ' values even when the data is not reloaded.
            _cfg.BusinessLogic.RefreshState_Grid()

            If _cfg.IsInitialised = False OrElse _cfg.Fields.Grid.IsDirty OrElse Grid_DATA.IsValid = False Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If

        End Sub

#End Region


#Region " RefreshState_Grid "

        ''' <summary>
        ''' The grid is disabled when the state reports no benefit, and the edit button when the
        ''' answer is not Yes. Only the edit button's permission is applied here; the grid's
        ''' permission is applied by Grid.ApplyPermissionType in Main_RefreshControlPermissions.
        ''' </summary>
        Public Sub RefreshState_Grid()

            Try

                With _cfg.Fields
                    Dim gridState As State = GetState()
                    ' Resetting first stops a Disabled from an earlier pass from staying in place
                    ' after its condition clears.
                    .Grid.ControlPermissions.ResetState()
                    Fields.Grid_Columns.EditTaxUnemploymentBenefitButton.ControlPermissions.ResetState()

                    If gridState.HasNoTaxUnemploymentBenefit Then
                        .Grid.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    If gridState.NonUSUnemploymentBenefitYNAnswerID_IsNotYes Then
                        Fields.Grid_Columns.EditTaxUnemploymentBenefitButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    Fields.Grid_Columns.EditTaxUnemploymentBenefitButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSUnemploymentBenefit\TaxReturn_NonUSUnemploymentBenefit.Editor\BusinessLogic.vb", "RefreshState_Grid")
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSUnemploymentBenefit\TaxReturn_NonUSUnemploymentBenefit.Editor\BusinessLogic.vb", "RefreshState_Grid")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region


#Region " Grid_ButtonClick "

        ''' <summary>
        ''' The button name must match exactly; any other name does nothing. Unlike the add path,
        ''' the refresh after the dialog does not check whether this screen is dirty.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, ByVal buttonName As String, ByVal row As GridRow)

            With _cfg.Fields

                Select Case buttonName

                    Case "GRID_EDITTAXUNEMPLOYMENTBENEFITBUTTON"
                        ' A row whose benefit ID is Nothing opens no dialog.
                        If row.Value(Fields.Grid_Columns.TaxUnemploymentBenefitID) IsNot Nothing Then

                            ' DirectCast needs the cell to hold a boxed Integer or Nothing; any
                            ' other type throws out of this handler, which has no try block.
                            Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(TaxUnemploymentBenefit.Editor.Configuration),
                                  New TaxUnemploymentBenefit.Editor.SpawnParameters() With {
                                .TaxUnemploymentBenefitID = DirectCast(row.Value(Fields.Grid_Columns.TaxUnemploymentBenefitID), Integer?)
                                })
                            ' rowversion validation
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                                _cfg.Refresh()
                            End If

                        End If

                End Select

            End With

        End Sub

        ''' <summary>
        ''' A double-click acts as the edit button when that button is Enabled, or when it is
        ''' EnabledReadOnly and both IsDataAction and ControlPermissions.IsModal are False. For
        ''' example, a dirty screen sets the button to EnabledReadOnly through
        ''' Main_RefreshControlPermissions, so the row opens only if both flags are False.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

            With _cfg.Fields
                If Fields.Grid_Columns.EditTaxUnemploymentBenefitButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
                    OrElse (Fields.Grid_Columns.EditTaxUnemploymentBenefitButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledReadOnly _
                    AndAlso Fields.Grid_Columns.EditTaxUnemploymentBenefitButton.IsDataAction = False AndAlso Fields.Grid_Columns.EditTaxUnemploymentBenefitButton.ControlPermissions.IsModal = False) Then
                    Grid_ButtonClick(sender, "GRID_EDITTAXUNEMPLOYMENTBENEFITBUTTON", row)
                End If
            End With

        End Sub
#End Region

#Region " ComboBox Event Code "

        ''' <summary>
        ''' Executes after the SelectedValue property for the NonUSUnemploymentBenefitYNAnswerIDComboBox has changed.
        ''' </summary>
        Public Sub NonUSUnemploymentBenefitYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    ' Marking the binder dirty first lets the permission refresh see a dirtiness
                    ' change. RefreshState then re-evaluates the answer, so the add button follows
                    ' the new selection.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.ComboBox, Nothing)
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSUnemploymentBenefit\TaxReturn_NonUSUnemploymentBenefit.Editor\BusinessLogic.vb", "NonUSUnemploymentBenefitYNAnswerIDComboBox_SelectedValueChanged")
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSUnemploymentBenefit\TaxReturn_NonUSUnemploymentBenefit.Editor\BusinessLogic.vb", "NonUSUnemploymentBenefitYNAnswerIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub


#End Region

#Region " Main_RefreshControlPermissions "

        ''' <summary>
        ''' Refreshes control permissions on the main tab
        ''' </summary>
        '''<param name="userInteractionType">UserInteractionType to indicate where the call is coming from.
        ''' <example>When ComboBox values change and the user has interacted with the UI.</example>
        '''</param>
        ''' <remarks>
        ''' 1. Add handling for the UserInteractionType if it is desired for a UserInteractionType to affect control permissions.
        ''' 2. Call when the dirtiness state of the screen changes.
        ''' </remarks>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            ' The modal block runs only when dirtiness changes. A ComboBox call leaves the combo's
            ' modal permission as it was, so the combo the user is editing stays editable.
            ' _isDirty is updated in every case, so a later SelectTab call at the same dirtiness
            ' does not revisit the combo.
            With _cfg.Fields
                Dim dirty As Boolean = _cfg.DataBinder.IsDirty
                Dim valid As Boolean = True

                If dirty <> _isDirty Then

                    Dim modalPermissionType_FieldsEnabled As PermissionType
                    Dim modalPermissionType_GridsEnabled As PermissionType
                    _isDirty = dirty

                    If dirty Then
                        modalPermissionType_FieldsEnabled = PermissionType.EnabledReadOnly
                        modalPermissionType_GridsEnabled = PermissionType.Disabled
                    Else
                        modalPermissionType_FieldsEnabled = PermissionType.Enabled
                        modalPermissionType_GridsEnabled = PermissionType.Enabled
                    End If

                    If userInteractionType = UserInteractionType.SelectTab Then
                        .NonUSUnemploymentBenefitYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalPermissionType_FieldsEnabled
                    ElseIf userInteractionType = UserInteractionType.ComboBox Then
                    ElseIf userInteractionType = UserInteractionType.Grid Then
                        .NonUSUnemploymentBenefitYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalPermissionType_FieldsEnabled
                    End If

                    .Main_AddTaxUnemploymentBenefitButton.ControlPermissions.ModalPermissionType = modalPermissionType_GridsEnabled

                    Fields.Grid_Columns.EditTaxUnemploymentBenefitButton.ControlPermissions.ModalPermissionType = modalPermissionType_FieldsEnabled

                End If

                ' valid stays True in this method, so save is enabled exactly when the screen is
                ' dirty.
                If dirty AndAlso valid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' A clean screen restores the cancel button's default caption; a dirty one shows
                ' "&Cancel", where the ampersand makes C the WinForms access key.
                If dirty = False Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If

                ' cancel button always enabled
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

                ' Applies grid permissions so that modal changes made above and state changes made
                ' by RefreshState_Grid take effect together.
                .Grid.ApplyPermissionType()

            End With

        End Sub

#End Region

#Region " State Functions "

        ''' <summary>
        ''' The argument order must match the State constructor: no tax return ID, has tax return
        ''' ID, HasTaxUnemploymentBenefit matching False, IsNotValidNationality matching True,
        ''' answer not Yes, and TaxReturnStatusID_IsFinal matching True.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields
                Return New State(Not .TaxReturnID.HasValue,
                         .TaxReturnID.HasValue,
                         GeneralHelpers.ExactMatch(.HasTaxUnemploymentBenefit, False),
                         GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
                         Not .NonUSUnemploymentBenefitYNAnswerIDComboBox.SelectedValue.HasValue OrElse
                             Not GeneralHelpers.ExactMatch(.NonUSUnemploymentBenefitYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True),
                         GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True)
                        )
            End With

        End Function

        ''' <summary>
        ''' Each condition only lowers a permission and none raises it again, so one true condition
        ''' is enough. For example, a final return with a valid nationality and a Yes answer leaves
        ''' the combo and save button EnabledReadOnly and the add button Disabled.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With _cfg.Fields
                    _currentState = GetState()

                    ' reset the states of each control before setting it
                    .MainSaveButton.ControlPermissions.ResetState()
                    ' Resetting all three controls before the conditions means a permission
                    ' lowered on an earlier call is lifted once its condition no longer holds.
                    .NonUSUnemploymentBenefitYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .Main_AddTaxUnemploymentBenefitButton.ControlPermissions.ResetState()

                    If _currentState.IsNotValidNationality Then
                        .NonUSUnemploymentBenefitYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.EnabledReadOnly
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .NonUSUnemploymentBenefitYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.EnabledReadOnly
                    End If

                    If _currentState.IsNotValidNationality Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.EnabledReadOnly
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.EnabledReadOnly
                    End If

                    If _currentState.IsNotValidNationality Then
                        .Main_AddTaxUnemploymentBenefitButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.NonUSUnemploymentBenefitYNAnswerID_IsNotYes Then
                        .Main_AddTaxUnemploymentBenefitButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .Main_AddTaxUnemploymentBenefitButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' apply their state to the control
                    .NonUSUnemploymentBenefitYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    ' Applying only after every condition is set means each control receives its
                    ' final combined permission once.
                    .Main_AddTaxUnemploymentBenefitButton.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSUnemploymentBenefit\TaxReturn_NonUSUnemploymentBenefit.Editor\BusinessLogic.vb", "RefreshState")
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSUnemploymentBenefit\TaxReturn_NonUSUnemploymentBenefit.Editor\BusinessLogic.vb", "RefreshState")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#End Region

#Region " Main Tab / Toolbar "

#Region " Save "

        ''' <summary>
        ''' Saves in a fixed order: permission check, DataBinder.Main_PreSave, the custom pre-save
        ''' hook, then DataBinder.Main_Save. A False result or a hook failure at any step stops
        ''' before the data is written.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim valid As Boolean = True

            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    If _cfg.DataBinder.Main_PreSave() Then

                        ' custom methods
                        Try
                            ' The hook's result is kept on the configuration; a failure exits, and
                            ' a message is shown only when the result has one.
                            _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                            If Not _cfg.CustomMethodResult.Success Then
                                If _cfg.CustomMethodResult.HasMessage Then
                                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                                End If
                                Exit Sub
                            End If
                        Catch ex As System.Exception
                            ' A hook exception is logged and shown, but it is not routed to
                            ' SetAbortAndClose, so the screen stays open for another try.
                            MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSUnemploymentBenefit\TaxReturn_NonUSUnemploymentBenefit.Editor\BusinessLogic.vb", "MainSaveButton_Click")
                            MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
                            Exit Sub
                        End Try

                        ' If the save fails, no close or refresh happens.
                        Dim saved As Boolean = _cfg.DataBinder.Main_Save()

                        If saved And valid Then

                            ' Closing on save sets DialogResult to OK, which closes the modal
                            ' dialog. Otherwise, when reset on save is off, the screen
                            ' reinitialises and refreshes for the same return; the reset case is
                            ' handled in the next block, which also runs when close on save is
                            ' set.
                            If _cfg.IsCloseOnSave Then
                                DirectCast(_cfg.DialogForm, Form).DialogResult = Windows.Forms.DialogResult.OK
                            Else
                                If Not _cfg.IsResetOnSave Then
                                    _cfg.IsInitialised = False
                                    ' Copying the current tax return ID into the spawn parameters
                                    ' makes the refresh reload the return that was just saved.
                                    _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                                    _cfg.Refresh()
                                End If
                            End If

                        End If

                        If saved And valid Then
                            If _cfg.IsResetOnSave Then
                                ' Reset on save refreshes without copying the tax return ID, so
                                ' the reload uses whatever the spawn parameters already hold.
                                _cfg.IsInitialised = False
                                _cfg.Refresh()
                            End If
                        End If

                    End If
                End If
            End With

        End Sub

#End Region

#Region " Cancel "

        ''' <summary>
        ''' Closes with DialogResult Cancel and no dirtiness check or prompt, so unsaved changes are
        ''' dropped and the caller sees Cancel.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                DirectCast(_cfg.DialogForm, Form).DialogResult = Windows.Forms.DialogResult.Cancel
                DirectCast(_cfg.DialogForm, Form).Close()
            End With
        End Sub

#End Region

#End Region

    End Class

End Namespace
