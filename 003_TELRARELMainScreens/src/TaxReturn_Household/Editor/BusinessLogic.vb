' Business logic for the tax return household editor screen. It builds a State snapshot from the
' screen's fields and combines it with the data binder's dirty flag to set permission layers on
' the yes/no combo box, the add and edit household buttons, the grid, and the save and cancel
' buttons. It maps keyboard shortcuts, and opens the tax household editor dialog for adds and
' edits, refreshing the screen afterwards. Saving runs the binder pre-save, then
' CustomMethods.Main_PreSave (which decides IsCloseOnSave), then the binder save, and finally
' either closes or reinitialises the screen. Every method works through the shared Configuration,
' and handler errors go to SetAbortAndClose followed by critical-error reporting.
Option Explicit On
Option Strict Off

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxHousehold.Editor
Imports System.Windows.Forms.Keys

Namespace TaxReturn_Household.Editor

    ''' <summary>
    ''' Enter business logic specific to the parent screen here, it will be inherited by other methods classes on the same screen.
    ''' </summary>
    Partial Public Class BusinessLogic

#Region " Private Properties "
        ''' <summary>
        ''' Shared screen configuration giving access to fields, data binder, dialog form and the
        ''' other method classes. It is assigned once in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Last snapshot stored by RefreshState. It stays Nothing until RefreshState first runs,
        ''' and RefreshState_Grid does not update it.
        ''' </summary>
        Private _currentState As State
#End Region

#Region " Properties : Public"
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property
#End Region
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region " Methods : KeyPreview "
#Region " Constructors "
        ''' <summary>
        ''' This method has been exposed publicly in case user requires the functionality to display outside of the KeyDown Event.
        ''' </summary>
        ''' <param name="e"></param>
        Public Sub KeyDown(e As KeyEventArgs)
            With _cfg
                Try
                    ' F7 and F8 pass False and True respectively to SelectNextControl, starting
                    ' from the screen's active control.
                    If e.KeyCode = F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = F12 Then
                        ' F12 and F11 only highlight their buttons, while Alt+S and Alt+C act on
                        ' them, and only when the button's current permission is Normal.
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf (e.Alt And e.KeyCode = S) AndAlso (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal) Then
                        ' Focus moves to the button before the click handler runs with Nothing
                        ' arguments. MainSaveButton_Click then checks the permission again itself.
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    ElseIf e.KeyCode = F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf (e.Alt And e.KeyCode = C) AndAlso (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal) Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                Catch busEx As ScreenDataException
                    ' A ScreenDataException passes its parameter text and user message on, while
                    ' any other exception is passed alone. In either case Finally reports a
                    ' critical error whenever the abort flag is set.
                    _cfg.SetAbortAndClose(busEx, busEx.Message, busEx.ParameterText, busEx.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub
#End Region
#End Region

#Region " Methods : TaxReturn_HouseholdCollection_ChildGrid & NavigationGrid "

#Region " Events "
        Public Sub MAIN_ADDTAXHOUSEHOLDBUTTON_Click(sender As Object, e As EventArgs)
            Dim result As ScreenResult

            With _cfg.Fields
                ' The tax household editor opens as a dialog, seeded with this screen's
                ' TaxReturnID so the new household belongs to the current return.
                result = App.MainForm.OpenDialog(GetType(TaxHousehold.Editor.Configuration),
                                         New TaxHousehold.Editor.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID})

                ' The reload is skipped while the binder holds unsaved edits, and also when the
                ' dialog was cancelled without a row version validation. For example, Cancel with
                ' HasRowVersionValidation False leaves the screen as it is.
                If Not _cfg.DataBinder.IsDirty AndAlso (result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation) Then
                    _cfg.Refresh()
                End If
            End With
        End Sub

#End Region

#End Region

#Region " Methods : Grids "

#Region " Methods : Public "
        ''' <summary>
        ''' The grid is initialised lazily on first use and its state permissions are applied. Data
        ''' is reloaded only when the screen is not yet initialised, the grid is dirty, or Grid_DATA
        ''' is not valid.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            _cfg.BusinessLogic.RefreshState_Grid()

            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                ' After a reload the grid's dependency permission layer is reset to Normal.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Normal
            End If
        End Sub
#End Region

#Region " Methods : State "

        ''' <summary>
        ''' A fresh State is computed locally rather than stored. The grid's state permission
        ''' becomes None when HasNoTaxHousehold is set.
        ''' </summary>
        Public Sub RefreshState_Grid()
            Try
                With _cfg.Fields
                    Dim state As State = GetState()
                    ' ResetState clears the previous state layer, so a None from an earlier call
                    ' does not persist once the household exists.
                    .Grid.ControlPermissions.ResetState()

                    If state.HasNoTaxHousehold Then .Grid.ControlPermissions.StatePermissionType = PermissionType.None
                End With
            Catch busEx As ScreenDataException
                _cfg.SetAbortAndClose(busEx, busEx.Message, busEx.ParameterText, busEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            Dim result As ScreenResult

            With _cfg.Fields
                ' Only the edit button name is handled, and any other button name falls through
                ' with no action.
                Select Case buttonName
                    Case "GRID_EDITTAXHOUSEHOLDBUTTON"
                        ' Rows without a TaxHouseholdID open nothing. Unlike the add handler, the
                        ' refresh after editing does not check the dirty flag.
                        If row.Value(Fields.Grid_Columns.TaxHouseholdID) IsNot Nothing Then
                            result = App.MainForm.OpenDialog(GetType(TaxHousehold.Editor.Configuration),
                                                                 New TaxHousehold.Editor.SpawnParameters With {.TaxHouseholdID = row.Value(Fields.Grid_Columns.TaxHouseholdID)})
                            If result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
                        End If

                End Select
            End With
        End Sub

        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields
                ' AndAlso binds tighter than OrElse, so a double-click edits when the button is
                ' Normal, or when it is ReadOnly, not a data action and not modal. A Normal button
                ' therefore always triggers, and a ReadOnly modal one never does.
                If Fields.Grid_Columns.EditTaxHouseholdButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal OrElse
                   Fields.Grid_Columns.EditTaxHouseholdButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
                   Not Fields.Grid_Columns.EditTaxHouseholdButton.IsDataAction AndAlso
                   Not Fields.Grid_Columns.EditTaxHouseholdButton.ControlPermissions.IsModal Then
                    Grid_ButtonClick(sender, "GRID_EDITTAXHOUSEHOLDBUTTON", row)
                End If
            End With
        End Sub

#End Region

#End Region


#Region " Methods : Form Fields "

#Region " Events "

#Region " Events : SelectedValueChanged "
        ''' <summary>
        ''' The dirty flag is set before permissions are recalculated, so
        ''' Main_RefreshControlPermissions sees the change and RefreshState then reapplies the state
        ''' layer.
        ''' </summary>
        Public Sub HouseholdYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' Event Handler Logic
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.DataLoad)
                    RefreshState()
                End With

            Catch busEx As ScreenDataException
                _cfg.SetAbortAndClose(busEx, busEx.Message, busEx.ParameterText, busEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region


#End Region

#Region " Methods : Public "

        ''' <summary>
        ''' The Static previousIsDirty starts False and lives per instance, so the modal permissions
        ''' for the combo box, add button and edit column change only when dirtiness flips. For
        ''' example, on the first edit with DataLoad, the add button becomes None, the edit column
        ''' ReadOnly, and the combo box is left alone. After a clean reload all three return to
        ''' Normal.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
            Static previousIsDirty As Boolean
            Dim isDirtyPermissionType As PermissionType
            Dim hasNoIDPermissionType As PermissionType

            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                ' isValid is fixed at True here, so the save button's modal permission follows
                ' dirtiness alone.
                Dim isValid As Boolean = True

                If isDirty Xor previousIsDirty Then
                    previousIsDirty = isDirty
                    If isDirty Then
                        isDirtyPermissionType = PermissionType.ReadOnly
                        hasNoIDPermissionType = PermissionType.None
                    Else
                        isDirtyPermissionType = PermissionType.Normal
                        hasNoIDPermissionType = PermissionType.Normal
                    End If

                    If userInteractionType = UserInteractionType.Startup Then
                        .HouseholdYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = isDirtyPermissionType
                    ElseIf userInteractionType = UserInteractionType.DataLoad Then
                        ' Set permission per above.
                    ElseIf userInteractionType = UserInteractionType.Dirty Then
                        .HouseholdYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = isDirtyPermissionType
                    End If
                    .Main_AddTaxHouseholdButton.ControlPermissions.ModalPermissionType = hasNoIDPermissionType
                    Fields.Grid_Columns.EditTaxHouseholdButton.ControlPermissions.ModalPermissionType = isDirtyPermissionType
                End If

                If isDirty AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Normal

                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.None
                End If

                If isDirty = False Then
                    ' A clean screen keeps the default caption. A dirty one shows "&Cancel", whose
                    ' mnemonic matches the Alt+C shortcut.
                    .MainCancelButton.ResetCaption()

                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
                ' The grid applies its permissions so that the edit column's new modal type takes
                ' effect.
                .Grid.ApplyPermissionType()
            End With
        End Sub

#End Region

#Region " Methods : State "

        ''' <summary>
        ''' Each argument is a boolean read from the fields. For the combo box, OrElse avoids
        ''' reading SelectedDataRow when nothing is selected, and the argument is true unless the
        ''' selected row's ISYES exactly matches True.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(.TaxReturnID Is Nothing,
                                 .TaxReturnID IsNot Nothing,
                                 GeneralHelpers.ExactMatch(.HasTaxHousehold,
                                            False),
                                 .HouseholdYNAnswerIDComboBox.SelectedValue Is Nothing OrElse
                                 Not GeneralHelpers.ExactMatch(.HouseholdYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES),
                                                True),
                                 GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
                                 GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True)
                                )
            End With
        End Function

        ''' <summary>
        ''' Each control's state layer is reset first and then set by every condition that applies.
        ''' Overlapping conditions write the same value, so their order does not matter. For
        ''' example, a final return makes the combo box and save button ReadOnly and hides the add
        ''' button.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    ' The snapshot is stored so CurrentState reflects the most recent evaluation.
                    _currentState = GetState()
                    .MainSaveButton.ControlPermissions.ResetState()

                    .HouseholdYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .Main_AddTaxHouseholdButton.ControlPermissions.ResetState()
                    If _currentState.IsNotValidNationality Then
                        .HouseholdYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .HouseholdYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.IsNotValidNationality Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.HouseholdYNAnswerID_IsNotYes Then
                        .Main_AddTaxHouseholdButton.ControlPermissions.StatePermissionType = PermissionType.None
                    End If
                    If _currentState.IsNotValidNationality Then
                        .Main_AddTaxHouseholdButton.ControlPermissions.StatePermissionType = PermissionType.None
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .Main_AddTaxHouseholdButton.ControlPermissions.StatePermissionType = PermissionType.None
                    End If


                    ' Permissions are applied only after all state types are set, and the save
                    ' button's state layer combines with the modal layer set by
                    ' Main_RefreshControlPermissions.
                    .HouseholdYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .Main_AddTaxHouseholdButton.ControlPermissions.ApplyPermissionType()

                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch busEx As ScreenDataException
                _cfg.SetAbortAndClose(busEx, busEx.Message, busEx.ParameterText, busEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#End Region

#Region " Methods : MainButtonBar "

#Region " Events "
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim isValidateSuccess As Boolean = True
            Dim isSaveSuccess As Boolean

            With _cfg.Fields
                ' Save runs only when the button's permission is Normal and the binder's
                ' Main_PreSave returns True. The custom pre-save then sets IsCloseOnSave, to False
                ' when the combo value is 1 and True otherwise.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal AndAlso _cfg.DataBinder.Main_PreSave Then
                    Try
                        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)

                        ' A failed custom result, or an exception (which is logged), shows a
                        ' message and stops before anything is written.
                        If Not _cfg.CustomMethodResult.Success Then
                            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                            Exit Sub
                        End If

                    Catch ex As Exception
                        MainForm.LogCustomMethodException(ex)
                        MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
                        Exit Sub
                    End Try

                    isSaveSuccess = _cfg.DataBinder.Main_Save()

                    If isSaveSuccess And isValidateSuccess Then
                        ' When IsCloseOnSave is set, the dialog closes with OK. Otherwise, unless
                        ' reset-on-save applies, the screen reinitialises with the current
                        ' TaxReturnID copied into the spawn parameters so the reload targets the
                        ' same return.
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                        Else
                            If _cfg.IsResetOnSave = False Then
                                _cfg.IsInitialised = False
                                _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                                _cfg.Refresh()
                            End If
                        End If
                    End If

                    ' Reset-on-save reinitialises without updating the spawn parameters. This
                    ' block also runs when IsCloseOnSave has already set the dialog result.
                    If isSaveSuccess And isValidateSuccess AndAlso _cfg.IsResetOnSave = True Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If

                End If
            End With
        End Sub

        ''' <summary>
        ''' The dialog closes with a Cancel result straight away, and no dirty check is made here.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

#End Region

#End Region

    End Class

End Namespace
