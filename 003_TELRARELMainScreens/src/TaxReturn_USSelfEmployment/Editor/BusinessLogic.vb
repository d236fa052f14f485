' Runs the editor screen for the US self-employment part of a tax return, handling shortcut keys,
' a yes/no combo box, a grid of self-employment rows and the save and cancel buttons. Control
' permissions come from two layers: RefreshState and RefreshState_Grid set state permissions from
' a State snapshot built by GetState, and Main_RefreshControlPermissions sets modal permissions
' from whether the data binder is dirty. The add and edit actions open a child dialog through
' App.MainForm.OpenDialog and reload this screen only if that dialog was not cancelled or it
' reports row-version validation. Most handlers pass exceptions to SetAbortAndClose and then call
' ScreenCriticalError once the abort flag is set.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_USSelfEmployment.Editor

    ''' <summary>
    ''' Keeps only the configuration and the last state snapshot, and reaches all fields, the binder
    ''' and the dialog form through _cfg.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Given once in the constructor and used by every member.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only RefreshState assigns this; RefreshState_Grid builds its own snapshot and leaves
        ''' this field unchanged.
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

#Region "Screen Events"

        ''' <summary>
        ''' Opens the add dialog for the current TaxReturnID, then reloads the screen when the
        ''' binder is clean and the dialog either did not return Cancel or reports row-version
        ''' validation.
        ''' </summary>
        Public Sub MAIN_ADDTAXSELFEMPLOYMENT_USBUTTON_Click(ByVal sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                Dim result = App.MainForm.OpenDialog(GetType(Screens.TaxSelfEmployment_US.Editor.Configuration), _
                                                     New Screens.TaxSelfEmployment_US.Editor.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID})
                ' A full refresh would throw away unsaved edits on this screen, so it is skipped
                ' while the binder is dirty.
                If Not _cfg.DataBinder.IsDirty Then
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' F7 and F8 move focus from the active control, passing False for F7 and True for F8. F12
        ''' and F11 highlight the save and cancel buttons, and Alt+S and Alt+C run those handlers
        ''' directly, but only when the button's current permission is Enabled.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg

                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' Passes Nothing for sender and args; MainSaveButton_Click checks the
                            ' Enabled permission again before it does anything.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If

                End With
            Catch ex As Structures.ScreenDataException
                ' A ScreenDataException passes its parameter text and user message on, while the
                ' generic handler below passes Nothing for both.
                _cfg.SetAbortAndClose(ex, _
                                      ex.Message, _
                                      ex.ParameterText, _
                                      ex.UserErrorMessage, _
                                      Nothing, _
                                      "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USSelfEmployment\TaxReturn_USSelfEmployment.Editor\BusinessLogic.vb", _
                                      "KeyDown")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, _
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USSelfEmployment\TaxReturn_USSelfEmployment.Editor\BusinessLogic.vb", _
                                       "KeyDown")
            Finally
                ' Also runs when nothing was thrown, so an abort flag that is already set still
                ' raises the critical error here.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region "Grid Events"

        ''' <summary>
        ''' Initialises the grid on first use and refreshes its state permissions on every call. It
        ''' reloads grid data only when the screen is not initialised, the grid is dirty or
        ''' Grid_DATA is invalid, and only after a reload sets the dependency permission to Enabled.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(ByVal sender As System.Object, e As System.EventArgs)

            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            ' Called on every save (in addition to load).
            _cfg.BusinessLogic.RefreshState_Grid()

            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()

                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If

        End Sub

        ''' <summary>
        ''' Builds a fresh snapshot and disables the grid when there are no self-employment records.
        ''' It disables the edit column button for invalid nationality, a non-yes answer or a final
        ''' return; each rule sets the same value, so their order does not matter.
        ''' </summary>
        Public Sub RefreshState_Grid()
            Try
                With _cfg.Fields
                    Dim gridState = GetState()
                    ' Clears earlier state permissions so that a condition that no longer holds
                    ' does not leave a control disabled.
                    .Grid.ControlPermissions.ResetState()
                    Fields.Grid_Columns.EditTaxSelfEmployment_USButton.ControlPermissions.ResetState()

                    If gridState.HasNoTaxSelfEmployment_US Then
                        .Grid.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If gridState.IsNotValidNationality Then
                        Fields.Grid_Columns.EditTaxSelfEmployment_USButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If gridState.NonUSSelfEmploymentYNAnswerID_IsNotYes Then
                        Fields.Grid_Columns.EditTaxSelfEmployment_USButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If gridState.TaxReturnStatusID_IsFinal Then
                        Fields.Grid_Columns.EditTaxSelfEmployment_USButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' Only the edit button's permission is applied here; the grid's own
                    ' ApplyPermissionType call is in Main_RefreshControlPermissions.
                    Fields.Grid_Columns.EditTaxSelfEmployment_USButton.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, _
                                      ex.Message, _
                                      ex.ParameterText, _
                                      ex.UserErrorMessage, _
                                      Nothing, _
                                      "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USSelfEmployment\TaxReturn_USSelfEmployment.Editor\BusinessLogic.vb", _
                                      "RefreshState_Grid")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, _
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USSelfEmployment\TaxReturn_USSelfEmployment.Editor\BusinessLogic.vb", _
                                       "RefreshState_Grid")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Handles only the edit button name and ignores any other. Rows without a
        ''' TaxSelfEmploymentID open nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_EDITTAXSELFEMPLOYMENT_USBUTTON"
                        If Not row.Value(Fields.Grid_Columns.TaxSelfEmploymentID) Is Nothing Then
                            Dim result = App.MainForm.OpenDialog(GetType(Screens.TaxSelfEmployment_US.Editor.Configuration), _
                                                                 New Screens.TaxSelfEmployment_US.Editor.SpawnParameters With {.TaxSelfEmploymentID = CType(row.Value(Fields.Grid_Columns.TaxSelfEmploymentID), Integer?)})
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                                ' While this screen has unsaved edits, only the grid is reloaded,
                                ' so those edits survive; otherwise the whole screen refreshes.
                                If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_Grid() Else _cfg.Refresh()
                            End If

                        End If
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Treats a double-click as the edit button when that button is Enabled. It also does so
        ''' when the button is ReadOnly but neither a data action nor modal, so a locked row can
        ''' still be opened for viewing.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
            With _cfg.Fields
                If Fields.Grid_Columns.EditTaxSelfEmployment_USButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
                   OrElse (Fields.Grid_Columns.EditTaxSelfEmployment_USButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly _
                           AndAlso Not Fields.Grid_Columns.EditTaxSelfEmployment_USButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditTaxSelfEmployment_USButton.ControlPermissions.IsModal) Then
                    Me.Grid_ButtonClick(sender, "GRID_EDITTAXSELFEMPLOYMENT_USBUTTON", row)
                End If
            End With
        End Sub

#End Region

#Region "Main Events"

        ''' <summary>
        ''' Marks the binder dirty first, because Main_RefreshControlPermissions reads IsDirty. It
        ''' then runs RefreshState so the add button follows the new yes/no answer.
        ''' </summary>
        Public Sub USSelfEmploymentYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.Control, Nothing)

                    RefreshState()

                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, _
                                      ex.Message, _
                                      ex.ParameterText, _
                                      ex.UserErrorMessage, _
                                      Nothing, _
                                      "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USSelfEmployment\TaxReturn_USSelfEmployment.Editor\BusinessLogic.vb", _
                                      "USSelfEmploymentYNAnswerIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, _
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USSelfEmployment\TaxReturn_USSelfEmployment.Editor\BusinessLogic.vb", _
                                       "USSelfEmploymentYNAnswerIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


#End Region

#Region "State"

        ''' <summary>
        ''' The modal block runs only when the dirty flag changes. Because oldIsDirty is a Static
        ''' local of an instance method, it is kept per instance and starts False. Example: the
        ''' first call with a dirty binder disables the add button and makes the edit column
        ''' ReadOnly; a later clean call sets both back to Enabled.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            Static oldIsDirty As Boolean
            With _cfg.Fields

                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                ' Never set to False here, so whether save is enabled depends only on the dirty
                ' flag.
                Dim isValidInScreen As Boolean = True

                If isDirty <> oldIsDirty Then

                    oldIsDirty = isDirty

                    Dim modalRecordControlType As PermissionType
                    Dim actionButtonPermissionType As PermissionType
                    If isDirty Then
                        modalRecordControlType = PermissionType.ReadOnly
                        actionButtonPermissionType = PermissionType.Disabled
                    Else
                        modalRecordControlType = PermissionType.Enabled
                        actionButtonPermissionType = PermissionType.Enabled
                    End If

                    ' The Control branch leaves the combo's modal permission alone, so the combo
                    ' the user is changing does not lock itself.
                    If userInteractionType = UserInteractionType.Data Then
                        ' Modal Record permissions.
                        .USSelfEmploymentYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalRecordControlType
                    ElseIf userInteractionType = UserInteractionType.Control Then

                    ElseIf userInteractionType = UserInteractionType.Form Then
                        .USSelfEmploymentYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalRecordControlType
                    End If

                    ' Action Buttons.
                    .Main_AddTaxSelfEmployment_USButton.ControlPermissions.ModalPermissionType = actionButtonPermissionType

                    ' Grid permissions.
                    Fields.Grid_Columns.EditTaxSelfEmployment_USButton.ControlPermissions.ModalPermissionType = modalRecordControlType
                End If

                ' The save button is enabled only when there are unsaved changes.
                If isDirty AndAlso isValidInScreen Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' When the screen is dirty the caption becomes "&Cancel", whose mnemonic matches
                ' the Alt+C shortcut in KeyDown; otherwise the button's own caption is restored.
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

                ' Applies the grid permissions, including the state permission set by
                ' RefreshState_Grid.
                .Grid.ApplyPermissionType()

            End With
        End Sub

        ''' <summary>
        ''' Passes six flags by position, so their order must match the State constructor: no
        ''' TaxReturnID, has TaxReturnID, no self-employment records, invalid nationality, answer
        ''' not yes, and return is final.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields

                Return New State(Not .TaxReturnID.HasValue, _
                                 .TaxReturnID.HasValue, _
                                 GeneralHelpers.ExactMatch(.HasTaxSelfEmployment_US, False), _
                                 GeneralHelpers.ExactMatch(.IsNotValidNationality, True), _
                                 (Not .USSelfEmploymentYNAnswerIDComboBox.SelectedValue.HasValue OrElse _
                                  Not GeneralHelpers.ExactMatch(.USSelfEmploymentYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True)), _
                                 GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))
            End With
        End Function

        ''' <summary>
        ''' Stores a fresh snapshot and resets the combo, the add button and the save button.
        ''' Invalid nationality or a final return makes the combo and save ReadOnly, and the add
        ''' button is also disabled when the answer is not yes. Example: valid nationality, not
        ''' final, answer No disables only the add button.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    .MainSaveButton.ControlPermissions.ResetState()
                    .USSelfEmploymentYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .Main_AddTaxSelfEmployment_USButton.ControlPermissions.ResetState()

                    If _currentState.IsNotValidNationality Then
                        .USSelfEmploymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .USSelfEmploymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.IsNotValidNationality Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.IsNotValidNationality Then
                        .Main_AddTaxSelfEmployment_USButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.NonUSSelfEmploymentYNAnswerID_IsNotYes Then
                        .Main_AddTaxSelfEmployment_USButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .Main_AddTaxSelfEmployment_USButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If


                    .USSelfEmploymentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .Main_AddTaxSelfEmployment_USButton.ControlPermissions.ApplyPermissionType()

                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, _
                                      ex.Message, _
                                      ex.ParameterText, _
                                      ex.UserErrorMessage, _
                                      Nothing, _
                                      "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USSelfEmployment\TaxReturn_USSelfEmployment.Editor\BusinessLogic.vb", _
                                      "RefreshState")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, _
                                       "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USSelfEmployment\TaxReturn_USSelfEmployment.Editor\BusinessLogic.vb", _
                                       "RefreshState")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region " User-Initiated Operations "

        ''' <summary>
        ''' The steps run in a fixed order: Enabled check, binder pre-save, custom pre-save, save,
        ''' then close or reload. A failed binder pre-save, or a custom pre-save that fails or
        ''' throws, stops before anything is saved.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            ' Stays True throughout, so only saveOK decides what follows the save.
            Dim _isValid As Boolean = True
            With _cfg.Fields

                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                    If _cfg.DataBinder.Main_PreSave() Then


                        Try
                            ' Stored on the configuration so its message can be shown when Success
                            ' is False.
                            _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                            If Not _cfg.CustomMethodResult.Success Then
                                If _cfg.CustomMethodResult.HasMessage Then
                                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                                End If
                                Exit Sub
                            End If
                        Catch ex As Exception
                            MainForm.LogCustomMethodException(ex, _
                                   "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_USSelfEmployment\TaxReturn_USSelfEmployment.Editor\BusinessLogic.vb", _
                                   "MainSaveButton_Click")
                            ' Shows "An error occurred while performing the pre save action:"
                            ' followed by two line breaks and the exception message.
                            MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
                            Exit Sub
                        End Try

                        Dim saveOK As Boolean = _cfg.DataBinder.Main_Save()

                        ' When close-on-save is set, the dialog returns OK. Otherwise, unless
                        ' reset-on-save is set, the saved TaxReturnID is copied into the spawn
                        ' parameters so the reload opens the same record.
                        If saveOK And _isValid Then
                            If _cfg.IsCloseOnSave Then
                                _cfg.DialogForm.DialogResult = DialogResult.OK
                            Else
                                If Not _cfg.IsResetOnSave Then
                                    _cfg.IsInitialised = False
                                    _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                                    _cfg.Refresh()
                                End If
                            End If
                        End If

                        ' Reset-on-save reloads without copying TaxReturnID. If close-on-save is
                        ' also set, this refresh still runs after DialogResult is set.
                        If saveOK And _isValid Then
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
        ''' Closes without checking for unsaved changes. The Cancel result means a caller such as
        ''' the add or edit handler skips its refresh unless the dialog reports row-version
        ''' validation.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

#End Region

    End Class

End Namespace
