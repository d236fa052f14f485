' Runs a tax return's capital-gain-property tab. Add and edit buttons open the
' TaxCapitalGainProperty editor as a child dialog, shortcut keys drive focus, save and cancel, and
' a yes/no combo, the dirty flag and a State snapshot decide what each control may do. Every
' method works through the shared _cfg, which holds the fields, the data binder and the
' screen-level refresh and abort calls. When the combo changes, the screen is marked dirty, then
' Main_RefreshControlPermissions and then RefreshState run. A save goes through
' DataBinder.Main_PreSave, the custom Main_PreSave, then Main_Save, and ends by closing or
' reloading the screen.
Imports System.Windows.Forms
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls

Namespace TaxReturn_CapitalGainProperty.Editor

    Public Class BusinessLogic
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Only RefreshState assigns this snapshot. RefreshState_Grid builds its own local State
        ''' and never stores it here.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region "  Business Logic  -  Main_Screen Tab - AddTaxCapitalGainProperty_Button"

        ''' <summary>
        ''' The child dialog gets only the current TaxReturnID, so any record it creates hangs off
        ''' this return. The screen is reloaded only when it has no unsaved edits and the dialog
        ''' returned OK or flagged row-version validation. When the screen is dirty, nothing is
        ''' reloaded after adding.
        ''' </summary>
        Public Sub MAIN_ADDTAXCAPITALGAINPROPERTYBUTTON_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Open the supporting dialog in child mode, passing the required parent key values
                Dim spawnParams As New TaxCapitalGainProperty.Editor.SpawnParameters With {
                    .TaxReturnID = _cfg.Fields.TaxReturnID
                }

                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(TaxCapitalGainProperty.Editor.Configuration), spawnParams)

                If Not _cfg.DataBinder.IsDirty Then
                    If result.Result = DialogResult.OK OrElse result.HasRowVersionValidation Then _cfg.Refresh()
                End If

            End With

        End Sub

#End Region

#Region "   Business Logic   -  General Methods"

        ''' <summary>
        ''' F7 and F8 call SelectNextControl from the active control, with False and True
        ''' respectively. F12 and F11 only highlight Save and Cancel, while Alt+S and Alt+C run
        ''' them. Each branch exits at once, so only one key action happens per press.
        ''' </summary>
        Sub KeyDown(e As KeyEventArgs)

            Try

                With _cfg

                    If e.KeyCode = Keys.F7 Then

                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Exit Sub

                    ElseIf e.KeyCode = Keys.F8 Then

                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Exit Sub

                    ElseIf e.KeyCode = Keys.F12 Then

                        _cfg.Fields.MainSaveButton.Highlight()
                        Exit Sub

                    ElseIf e.Alt And e.KeyCode = Keys.S Then

                        ' Alt+S runs the save only when the Save button's current permission is
                        ' Enabled. Select moves focus to the button first, and
                        ' MainSaveButton_Click then checks the same permission again.
                        With .Fields.MainSaveButton

                            If .ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                                .Select()
                                _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

                            End If

                        End With

                        Exit Sub

                    ElseIf e.KeyCode = Keys.F11 Then

                        _cfg.Fields.MainCancelButton.Highlight()
                        Exit Sub

                    ElseIf e.Alt And e.KeyCode = Keys.C Then

                        ' Alt+C closes the dialog only when Cancel is Enabled.
                        ' Main_RefreshControlPermissions always sets Cancel's modal permission to
                        ' Enabled, but other permission layers can still block it.
                        With .Fields.MainCancelButton

                            If .ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                                .Select()
                                _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)

                            End If

                        End With

                        Exit Sub

                    End If

                End With

            Catch ex As Structures.ScreenDataException

                ' A ScreenDataException hands on its parameter text and user message. Any other
                ' exception at 124 is passed on without them.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                ' The Finally block checks the abort flag whether or not this call caught
                ' anything. A flag already set elsewhere also raises the critical-error screen
                ' here.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region

#Region "  Business Logic  -  On Screen Load and Grid Refreshes "

        ''' <summary>
        ''' The grid is initialised once and its permission state is recalculated on every call. Its
        ''' data is reloaded only when the screen is not yet initialised, the grid is dirty, or
        ''' Grid_DATA is not valid. After a reload the grid's dependency permission is set to
        ''' Enabled.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

            ' Ensure the grid is initialised (defines the column state)
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            ' Recalculate the control state for the grid
            _cfg.BusinessLogic.RefreshState_Grid()

            ' Refresh the data in the grid
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then

                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

            End If

        End Sub


        ''' <summary>
        ''' The grid is disabled only when HasTaxCapitalGainProperty matches False exactly through
        ''' ExactMatch. Any other value leaves it at the state given by ResetState.
        ''' </summary>
        Public Sub RefreshState_Grid()

            Try

                With _cfg.Fields

                    ' Recalculate the current state of the screen
                    Dim ts As State = GetState()

                    ' Reset the control state for every control
                    .Grid.ControlPermissions.ResetState()

                    ' Ensure the grid is disabled if there are no capital gain property records
                    If ts.HasNoTaxCapitalGainProperty Then .Grid.ControlPermissions.StatePermissionType = PermissionType.Disabled

                End With

            Catch ex As Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region

#Region "   Business Logic   -  Grid - Button Click"

        ''' <summary>
        ''' Dispatch goes by the column button's FullName. Grid_RowDoubleClick passes the literal
        ''' "GRID_EDITTAXCAPITALGAINPROPERTYBUTTON", so that literal must equal this FullName for
        ''' double-click editing to work. Any other button name returns without action.
        ''' </summary>
        Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

            With _cfg.Fields

                Select Case buttonName

                    Case .Grid_Columns.EditTaxCapitalGainPropertyButton.FullName

                        ' A row without a TaxCapitalGainPropertyID value opens nothing.
                        If Not row.Value(.Grid_Columns.TaxCapitalGainPropertyID) Is Nothing Then

                            Dim spawnParams As New TaxCapitalGainProperty.Editor.SpawnParameters With {
                                .TaxCapitalGainPropertyID = row.Value(_cfg.Fields.Grid_Columns.TaxCapitalGainPropertyID)
                            }

                            Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(TaxCapitalGainProperty.Editor.Configuration), spawnParams)

                            If result.Result = DialogResult.OK OrElse result.HasRowVersionValidation Then
                                ' Unlike the add button, a dirty screen still reloads something
                                ' here: only the grid, through DataBinder. A clean screen is
                                ' refreshed whole.
                                If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_Grid() Else _cfg.Refresh()
                            End If

                        End If

                    Case Else

                        Return

                End Select

            End With

        End Sub


        ''' <summary>
        ''' A double-click counts as an edit click when the edit button is Enabled. It also counts
        ''' when the button is ReadOnly, provided it is not a data action and not modal. While the
        ''' screen is dirty, Main_RefreshControlPermissions sets the edit column to ReadOnly, so
        ''' rows can still be opened then.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

            With _cfg.Fields

                If .Grid_Columns.EditTaxCapitalGainPropertyButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
                    (.Grid_Columns.EditTaxCapitalGainPropertyButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
                        Not .Grid_Columns.EditTaxCapitalGainPropertyButton.IsDataAction AndAlso
                        Not .Grid_Columns.EditTaxCapitalGainPropertyButton.ControlPermissions.IsModal) Then

                    Grid_ButtonClick(sender, "GRID_EDITTAXCAPITALGAINPROPERTYBUTTON", row)

                End If

            End With

        End Sub

#End Region

#Region "   Business Logic   -  Main - YN_Answer Changed"

        ''' <summary>
        ''' IsDirty must be set before Main_RefreshControlPermissions, because that method reads it
        ''' to choose permissions. RefreshState then recomputes
        ''' CapitalGainPropertyYNAnswerID_IsNotYes from the new selection.
        ''' </summary>
        Public Sub CapitalGainPropertyYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' Ensure the screen is set to dirty
                    _cfg.DataBinder.IsDirty = True

                    ' Reconfigure the screen for this change
                    Me.Main_RefreshControlPermissions(UserInteractionType.UserIsInteracting)
                    Me.RefreshState()

                End With

            Catch ex As Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region

#Region "   Business Logic   -  Main Permissions and State Logic"

        ''' <summary>
        ''' This starts as False, so a first call on a clean screen finds no change and skips the
        ''' modal updates below.
        ''' </summary>
        Private _prev_isDirty As Boolean

        ''' <summary>
        ''' Example: the dirty flag goes from False to True. The combo becomes ReadOnly (except for
        ''' UserIsInteracting), Add becomes Disabled, the grid's edit button becomes ReadOnly and
        ''' Save becomes Enabled. When the flag flips back, all of them return to Enabled and Save
        ''' to Disabled. Save, Cancel and the grid are updated on every call, even when the flag did
        ''' not change.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            With _cfg.Fields

                ' Call this only if the dirty state changes
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isDirty_HasChanged As Boolean = (isDirty <> _prev_isDirty)
                Dim includeDependencies As Boolean = True

                If isDirty_HasChanged Then

                    _prev_isDirty = isDirty

                    Dim ynCBPermissionType, addPermTypeValue As PermissionType
                    If isDirty Then
                        ynCBPermissionType = PermissionType.ReadOnly
                        addPermTypeValue = PermissionType.Disabled
                    Else
                        ynCBPermissionType = PermissionType.Enabled
                        addPermTypeValue = PermissionType.Enabled
                    End If

                    ' For UserIsInteracting, the combo's modal permission is left as it was. Only
                    ' Add and the grid's edit button follow the dirty flag.
                    If userInteractionType = UserInteractionType.UserIsEditing Then

                        .CapitalGainPropertyYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = ynCBPermissionType

                    ElseIf userInteractionType = UserInteractionType.UserIsInteracting Then

                    ElseIf userInteractionType = UserInteractionType.SystemIsEditing Then

                        .CapitalGainPropertyYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = ynCBPermissionType

                    End If

                    .Main_AddTaxCapitalGainPropertyButton.ControlPermissions.ModalPermissionType = addPermTypeValue
                    ' The edit column reuses the combo's value, so while dirty it becomes ReadOnly
                    ' rather than Disabled.
                    .Grid_Columns.EditTaxCapitalGainPropertyButton.ControlPermissions.ModalPermissionType = ynCBPermissionType

                End If


                ' SET BUTTON PERMISSIONS
                If isDirty AndAlso includeDependencies Then
                    ' includeDependencies is always True here, so Save's modal permission simply
                    ' follows the dirty flag.
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' The caption reads "&Cancel" while there are unsaved edits. Otherwise
                ' ResetCaption restores the button's own caption.
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If

                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

                ' Refresh the grid permissions
                .Grid.ApplyPermissionType()

            End With

        End Sub

        ''' <summary>
        ''' Add and Edit are opposites, both read from whether TaxReturnID has a value. IsNotYes is
        ''' True when no answer is selected, or when the selected row's ISYES field is not exactly
        ''' True. For example, an empty selection gives True, and RefreshState then disables Add.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                Return New State(Add:=Not .TaxReturnID.HasValue,
                                 capitalGainPropertyYNAnswerID_IsNotYes:=(Not .CapitalGainPropertyYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not ExactMatch(.CapitalGainPropertyYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)),
                                 Edit:=.TaxReturnID.HasValue,
                                 hasNoTaxCapitalGainProperty:=ExactMatch(.HasTaxCapitalGainProperty, False),
                                 isNotValidNationality:=ExactMatch(.IsNotValidNationality, True),
                                 taxReturnStatusID_IsFinal:=ExactMatch(.TaxReturnStatusID_IsFinal, True))

            End With

        End Function


        ''' <summary>
        ''' ResetState runs before the conditions, so a restriction whose condition no longer holds
        ''' is cleared. Several conditions that set the same permission act as an OR, and all of
        ''' them give the same value. ApplyPermissionType runs last, once all state values are
        ''' decided.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    ' Recalculate the current state of the screen
                    _currentState = GetState()

                    ' Reset the control state for every control
                    .MainSaveButton.ControlPermissions.ResetState()
                    .CapitalGainPropertyYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .Main_AddTaxCapitalGainPropertyButton.ControlPermissions.ResetState()

                    ' Set the control state of controls based on the current state

                    If _currentState.IsNotValidNationality Then .CapitalGainPropertyYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.TaxReturnStatusID_IsFinal Then .CapitalGainPropertyYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    ' This reads the same field through the CurrentState property.
                    If CurrentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                    If _currentState.CapitalGainPropertyYNAnswerID_IsNotYes Then .Main_AddTaxCapitalGainPropertyButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.IsNotValidNationality Then .Main_AddTaxCapitalGainPropertyButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.TaxReturnStatusID_IsFinal Then .Main_AddTaxCapitalGainPropertyButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

                    ' Apply the control state to all controls
                    .CapitalGainPropertyYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .Main_AddTaxCapitalGainPropertyButton.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()


                End With

            Catch ex As Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region

#Region "   Business Logic   -  MainSaveButton Click"

        ''' <summary>
        ''' The save proceeds only when Save is Enabled and DataBinder.Main_PreSave returns True.
        ''' The custom Main_PreSave can then veto it, with an optional message. An exception from
        ''' that method is logged, shown to the user, and ends the click without saving.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            Dim success As Boolean = True

            With _cfg.Fields

                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave Then

                    ' Run the custom method to selectively prevent the save action (if required)
                    Try : _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                        If Not _cfg.CustomMethodResult.Success Then
                            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                            Exit Sub
                        End If
                    Catch ex As Exception : MainForm.LogCustomMethodException(ex) : MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False) : Exit Sub : End Try

                    ' Call the main screen save process
                    Dim isSaved As Boolean = _cfg.DataBinder.Main_Save

                    ' With IsCloseOnSave, setting DialogResult to OK ends the dialog. Otherwise,
                    ' unless the screen resets on save, the current TaxReturnID is copied into the
                    ' spawn parameters before reinitialising, so the reload uses it.
                    If isSaved And success Then

                        If _cfg.IsCloseOnSave Then

                            ' If a child record was created, then this screen should always close afterwards
                            _cfg.DialogForm.DialogResult = DialogResult.OK

                        ElseIf Not _cfg.IsResetOnSave Then

                            ' Reload the current screen based on the values that are currently stored in the spawn parameters
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                            _cfg.Refresh()

                        End If

                    End If

                    ' The reset path also reloads but does not copy TaxReturnID, so it runs from
                    ' whatever the spawn parameters already hold.
                    If isSaved And success AndAlso _cfg.IsResetOnSave Then

                        ' Reload the screen and clear the spawn parameters
                        _cfg.IsInitialised = False
                        _cfg.Refresh()

                    End If

                End If

            End With

        End Sub

#End Region

#Region "   Business Logic   -  MainCancelButton Click"

        ''' <summary>
        ''' Cancel sets the result and closes right away, whatever the dirty state. No confirmation
        ''' is asked here.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()

            End With

        End Sub

#End Region

    End Class

End Namespace
