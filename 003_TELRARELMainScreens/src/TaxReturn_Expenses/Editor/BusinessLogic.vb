' Runs the tax-return expenses editor screen. It opens the US and non-US expense dialogs from the
' add buttons and from the grid rows, and it reloads the two expense grids. It also sets each
' control's permissions from two inputs: a State snapshot built from the bound fields, and the
' data binder's dirty flag. When a yes/no combo changes, the binder is marked dirty,
' Main_RefreshControlPermissions sets the modal permissions, and then RefreshState sets the state
' permissions. Saving runs the binder pre-save, then the custom pre-save, then the binder save,
' and then closes or reloads the screen. Several handlers send exceptions to SetAbortAndClose and
' then to ScreenCriticalError.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.DAL
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants

Namespace TaxReturn_Expenses.Editor

    ''' <summary>
    ''' Every method reaches the screen's fields, data binder, dialog form and spawn parameters
    ''' through the configuration passed to the constructor.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Only RefreshState assigns this field. Until RefreshState first runs, CurrentState
        ''' returns the default value of State.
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

#Region " General Screen Stuff - Top Level "

#Region " General UI Handling - Top Level "

        ''' <summary>
        ''' Opens the US expense dialog to add a new expense to the current tax return. It reloads
        ''' this screen only when the dialog was not cancelled, or when the dialog reports row
        ''' version validation. For example, a plain Cancel with no row version flag leaves the
        ''' screen untouched.
        ''' </summary>
        Public Sub MAIN_ADDTAXEXPENSE_USEXPENSEBUTTON_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields  ' Start - Editing zone 1a

            End With  ' End - Editing zone 1a

            Dim screenResult As Layout.Screens.ScreenResult

            screenResult = App.MainForm.OpenDialog(GetType(Main.Screens.TaxExpense_USExpense.Editor.Configuration),
                                                   New Main.Screens.TaxExpense_USExpense.Editor.SpawnParameters With {
                                                    .TaxReturnID = _cfg.Fields.TaxReturnID
                                                   }
                                                  )
            ' While the binder is dirty, nothing is reloaded here. The user's unsaved input stays
            ' as it is, and the new expense is not yet listed.
            If Not _cfg.DataBinder.IsDirty Then  ' Keeps potential scroll to new record
                If screenResult.Result <> System.Windows.Forms.DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then _cfg.Refresh()
            End If

        End Sub

        ''' <summary>
        ''' Mirrors the US add handler for the non-US expense dialog, with the same refresh rule:
        ''' reload only if the dialog was not cancelled or has row version validation, and only when
        ''' the binder is clean.
        ''' </summary>
        Public Sub MAIN_ADDTAXEXPENSE_NONUSEXPENSEBUTTON_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields  ' Start - Editing zone 1b

            End With ' End - Editing zone 1b

            Dim screenResult As Layout.Screens.ScreenResult

            screenResult = App.MainForm.OpenDialog(GetType(Main.Screens.TaxExpense_NonUSExpense.Editor.Configuration),
                                                   New Main.Screens.TaxExpense_NonUSExpense.Editor.SpawnParameters With {
                                                    .TaxReturnID = _cfg.Fields.TaxReturnID
                                                   }
                                                  )
            If Not _cfg.DataBinder.IsDirty Then  ' Keeps potential scroll to new record
                If screenResult.Result <> System.Windows.Forms.DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then _cfg.Refresh()
            End If

        End Sub

        ''' <summary>
        ''' Keyboard shortcuts for the screen. F7 and F8 move focus backward and forward from the
        ''' active control. F12 and F11 only highlight the Save and Cancel buttons. Alt+S and Alt+C
        ''' run the save or cancel handler, but only when that button's current permission is
        ''' Modifiable.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            Try

                With _cfg

                    'Global screen triggers
                    If e.KeyCode = Keys.F7 Then

                        'Previous control
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                    ElseIf e.KeyCode = Keys.F8 Then

                        'Next control
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    ElseIf e.KeyCode = Keys.F12 Then

                        _cfg.Fields.MainSaveButton.Highlight()

                    ElseIf e.Alt = True And e.KeyCode = Keys.S Then

                        'Save
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Modifiable Then
                            ' The button is selected before its handler runs. The handler gets
                            ' Nothing for both sender and event args, so MainSaveButton_Click
                            ' passes Nothing on to the custom pre-save method.
                            _cfg.Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then

                        _cfg.Fields.MainCancelButton.Highlight()

                    ElseIf e.Alt = True And e.KeyCode = Keys.C Then

                        'Close
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Modifiable Then
                            _cfg.Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                    End If

                End With

            Catch se As Common.Structures.ScreenDataException
                ' A ScreenDataException passes its message, parameter text and user message on.
                ' Any other exception passes only the exception itself.
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The Finally runs on every exit path. A screen already flagged for abort is
                ' therefore reported as a critical error even when this call raised no exception.
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region  ' General UI Handling - Top Level - End

        ''' <summary>
        ''' For each grid, in this order: initialise it once, recompute its hidden state, then
        ''' reload its data. The reload happens only when the screen is not yet initialised, the
        ''' grid holds unsaved changes, or the global data cache is invalid. Visibility is therefore
        ''' refreshed on every call, even when the data is not reloaded.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

            If Not _cfg.Fields.TaxExpense_NonUSGrid.IsInitialised Then _cfg.Fields.TaxExpense_NonUSGrid.Initialise()

            _cfg.BusinessLogic.RefreshState_TaxExpense_NonUSGrid()

            If Not _cfg.IsInitialised OrElse         ' If not initialised - always refresh
               _cfg.Fields.TaxExpense_NonUSGrid.IsDirty OrElse  ' If the local dataset is dirty -or-
               Not TaxExpense_NonUSGrid_DATA.IsValid Then   ' If the global data cache has been invalidated (or never set) for the current parameter hash - refresh
                _cfg.DataBinder.Refresh_TaxExpense_NonUSGrid()
                ' The grid's dependency permission is set to Modifiable only on the reload path. A
                ' grid that is not reloaded keeps whatever dependency permission it already had.
                _cfg.Fields.TaxExpense_NonUSGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Modifiable
            End If

            If Not _cfg.Fields.TaxExpense_USGrid.IsInitialised Then _cfg.Fields.TaxExpense_USGrid.Initialise()

            _cfg.BusinessLogic.RefreshState_TaxExpense_USGrid()

            If Not _cfg.IsInitialised OrElse         ' If not initialised - always refresh
               _cfg.Fields.TaxExpense_USGrid.IsDirty OrElse  ' If the local dataset is dirty -or-
               Not TaxExpense_USGrid_DATA.IsValid Then   ' If the global data cache has been invalidated (or never set) for the current parameter hash - refresh
                _cfg.DataBinder.Refresh_TaxExpense_USGrid()
                _cfg.Fields.TaxExpense_USGrid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Modifiable
            End If

        End Sub

#Region " General Properties/Definitions "

        ''' <summary>
        ''' Builds a fresh State through GetState without storing it in _currentState. It clears the
        ''' grid's state permissions, then hides the grid when the snapshot's HasNoTaxExpense_NonUS
        ''' flag is set.
        ''' </summary>
        Public Sub RefreshState_TaxExpense_NonUSGrid()

            Try

                With _cfg.Fields

                    Dim localState As State = GetState()

                    .TaxExpense_NonUSGrid.ControlPermissions.ResetState()

                    If localState.HasNoTaxExpense_NonUS Then .TaxExpense_NonUSGrid.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                End With

            Catch se As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Same as the non-US version for the US grid, driven by the snapshot's HasNoTaxExpense_US
        ''' flag. Like that version, it does not update CurrentState.
        ''' </summary>
        Public Sub RefreshState_TaxExpense_USGrid()

            Try

                With _cfg.Fields

                    Dim localState As State = GetState()

                    .TaxExpense_USGrid.ControlPermissions.ResetState()

                    If localState.HasNoTaxExpense_US Then .TaxExpense_USGrid.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                End With

            Catch se As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Handles only the edit button; any other button name falls through the Select Case and
        ''' does nothing. A row with no TaxExpenseID is ignored. Otherwise the non-US expense dialog
        ''' opens for that expense.
        ''' </summary>
        Public Sub TaxExpense_NonUSGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields  ' Start - Editing zone 7a
                Select Case buttonName
                    Case "TAXEXPENSE_NONUSGRID_EDITTAXEXPENSE_NONUSEXPENSEBUTTON"
                        ' 7a.1e
                        If row.Value(Fields.TaxExpense_NonUSGrid_Columns.TaxExpenseID) IsNot Nothing Then
                            Dim screenResult As Layout.Screens.ScreenResult
                            screenResult = App.MainForm.OpenDialog(GetType(Main.Screens.TaxExpense_NonUSExpense.Editor.Configuration),
                                                                   New Main.Screens.TaxExpense_NonUSExpense.Editor.SpawnParameters With {
                                                                   .TaxExpenseID = DirectCast(row.Value(Fields.TaxExpense_NonUSGrid_Columns.TaxExpenseID), Integer?)
                                                                   }
                                                                  )
                            ' With unsaved answers only the grid is reloaded, so they are kept.
                            If screenResult.Result <> System.Windows.Forms.DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
                                If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_TaxExpense_NonUSGrid() Else _cfg.Refresh()
                            End If
                        End If
                End Select
            End With  ' End - Editing zone 7a
        End Sub
        ''' <summary>
        ''' Opens the US expense dialog for the clicked row's TaxExpenseID. This differs from the
        ''' add handlers: when the binder is dirty, the US grid alone is reloaded instead of
        ''' skipping the refresh. A clean binder gets a full screen refresh.
        ''' </summary>
        Public Sub TaxExpense_USGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields  ' Start - Editing zone 7b
                Select Case buttonName
                    Case "TAXEXPENSE_USGRID_EDITTAXEXPENSE_USEXPENSEBUTTON"
                        ' 7b.1e
                        If row.Value(Fields.TaxExpense_USGrid_Columns.TaxExpenseID) IsNot Nothing Then
                            Dim screenResult As Layout.Screens.ScreenResult
                            screenResult = App.MainForm.OpenDialog(GetType(Main.Screens.TaxExpense_USExpense.Editor.Configuration),
                                                                   New Main.Screens.TaxExpense_USExpense.Editor.SpawnParameters With {
                                                                   .TaxExpenseID = DirectCast(row.Value(Fields.TaxExpense_USGrid_Columns.TaxExpenseID), Integer?)
                                                                   }
                                                                  )
                            If screenResult.Result <> System.Windows.Forms.DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
                                If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_TaxExpense_USGrid() Else _cfg.Refresh()
                            End If
                        End If
                End Select
            End With  ' End - Editing zone 7b
        End Sub

        ''' <summary>
        ''' Opens the row on double-click by forwarding to the edit button's handler, but only if
        ''' the edit button's current permission allows it. That means either Modifiable, or
        ''' ReadOnly while the button is neither a data action nor modal. A Hidden edit button
        ''' therefore also blocks double-click editing.
        ''' </summary>
        Friend Sub TaxExpense_NonUSGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields  ' Start - Editing zone 8a
                If (Fields.TaxExpense_NonUSGrid_Columns.EditTaxExpense_NonUSExpenseButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Modifiable) OrElse
                                    (Fields.TaxExpense_NonUSGrid_Columns.EditTaxExpense_NonUSExpenseButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadOnly AndAlso
                                    Not Fields.TaxExpense_NonUSGrid_Columns.EditTaxExpense_NonUSExpenseButton.IsDataAction AndAlso
                                    Not Fields.TaxExpense_NonUSGrid_Columns.EditTaxExpense_NonUSExpenseButton.ControlPermissions.IsModal) Then
                    TaxExpense_NonUSGrid_ButtonClick(sender, "TAXEXPENSE_NONUSGRID_EDITTAXEXPENSE_NONUSEXPENSEBUTTON", row)
                End If
            End With  ' End - Editing zone 8a
        End Sub
        ''' <summary>
        ''' Same gate as the non-US double-click, applied to the US edit button before forwarding to
        ''' the US button handler.
        ''' </summary>
        Friend Sub TaxExpense_USGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields  ' Start - Editing zone 8b
                If (Fields.TaxExpense_USGrid_Columns.EditTaxExpense_USExpenseButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Modifiable) OrElse
                                    (Fields.TaxExpense_USGrid_Columns.EditTaxExpense_USExpenseButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadOnly AndAlso
                                    Not Fields.TaxExpense_USGrid_Columns.EditTaxExpense_USExpenseButton.IsDataAction AndAlso
                                    Not Fields.TaxExpense_USGrid_Columns.EditTaxExpense_USExpenseButton.ControlPermissions.IsModal) Then
                    TaxExpense_USGrid_ButtonClick(sender, "TAXEXPENSE_USGRID_EDITTAXEXPENSE_USEXPENSEBUTTON", row)
                End If
            End With  ' End - Editing zone 8b
        End Sub
        ''' <summary>
        ''' The binder must be marked dirty before Main_RefreshControlPermissions runs, because that
        ''' method compares IsDirty with its cached value. The call passes UserInteractionType.User,
        ''' so the combos' own modal permissions are left unchanged. RefreshState then re-derives
        ''' the state permissions from the new answer.
        ''' </summary>
        Public Sub NonUSExpenseYNAnswerIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                ' Start - Editing zone 13.1
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.User)

                    ' End - Editing zone 13.1

                    RefreshState()

                End With
            Catch se As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Same sequence as the non-US combo. Both combos share the single dirty tracker field
        ''' below, so whichever one changes first triggers the permission switch.
        ''' </summary>
        Public Sub USExpenseYNAnswerIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                ' Start - Editing zone 13.2
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.User)

                    ' End - Editing zone 13.2

                    RefreshState()

                End With
            Catch se As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Holds the IsDirty value last seen by Main_RefreshControlPermissions. It starts False, so
        ''' a first call with a clean binder skips the modal-permission block entirely.
        ''' </summary>
        Dim dirty_NonUSExpenseYNAnswerIDComboBox As Boolean
        Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
            With _cfg.Fields

                Dim stateModifiable As Security.PermissionType
                Dim stateReadOnly As Security.PermissionType
                Dim isSaveable As Boolean = True

                ' Modal permissions are recomputed only when the dirty flag has changed since the
                ' last call. When the binder turns dirty, the add buttons become Hidden and the
                ' grid edit buttons ReadOnly. The combos become ReadOnly only for Modal or State
                ' interactions. When the binder becomes clean again, both values go back to
                ' Modifiable.
                If _cfg.DataBinder.IsDirty <> dirty_NonUSExpenseYNAnswerIDComboBox Then
                    dirty_NonUSExpenseYNAnswerIDComboBox = _cfg.DataBinder.IsDirty
                    If _cfg.DataBinder.IsDirty Then
                        stateReadOnly = Security.PermissionType.ReadOnly
                        stateModifiable = Security.PermissionType.Hidden
                    Else
                        stateReadOnly = Security.PermissionType.Modifiable
                        stateModifiable = Security.PermissionType.Modifiable
                    End If
                    If userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Modal Then
                        .NonUSExpenseYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = stateReadOnly
                        .USExpenseYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = stateReadOnly
                    ElseIf userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.User Then
                        'No action for data driven controls
                    ElseIf userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.State Then
                        .NonUSExpenseYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = stateReadOnly
                        .USExpenseYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = stateReadOnly
                    End If
                    .Main_AddTaxExpense_USExpenseButton.ControlPermissions.ModalPermissionType =
                        stateModifiable
                    .Main_AddTaxExpense_NonUSExpenseButton.ControlPermissions.ModalPermissionType =
                        stateModifiable
                    Fields.TaxExpense_NonUSGrid_Columns.EditTaxExpense_NonUSExpenseButton.ControlPermissions.ModalPermissionType =
                        stateReadOnly
                    Fields.TaxExpense_USGrid_Columns.EditTaxExpense_USExpenseButton.ControlPermissions.ModalPermissionType =
                        stateReadOnly
                End If

                ' isSaveable is set to True and never changed, so the Save button's modal
                ' permission follows the dirty flag alone: Modifiable when dirty, Hidden when
                ' clean. Unlike the block above, this runs on every call.
                If _cfg.DataBinder.IsDirty AndAlso isSaveable Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType =
                        Security.PermissionType.Modifiable
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType =
                        Security.PermissionType.Hidden
                End If

                ' The ampersand in "&Cancel" marks the Alt+C mnemonic in WinForms. A clean screen
                ' gets the default caption back. The Cancel button stays Modifiable in either
                ' case.
                If Not _cfg.DataBinder.IsDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType =
                    Security.PermissionType.Modifiable

                ' Editing zone 16.1

                ' End - Editing zone 16.1
                .TaxExpense_NonUSGrid.ApplyPermissionType()
                .TaxExpense_USGrid.ApplyPermissionType()

            End With
        End Sub

#End Region ' General Properties/Definitions

#End Region ' General Screen Stuff - Top Level


#Region " Main Loading "

        ''' <summary>
        ''' Builds a new State from the current field values on every call. The first two arguments
        ''' are complementary flags for whether TaxReturnID has a value. The has-expense,
        ''' nationality and final-status fields are compared through ExactMatch with fixed nullable
        ''' Booleans.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields  ' Start - Editing zone 18
                Dim state As New State(Not .TaxReturnID.HasValue,
                                       .TaxReturnID.HasValue,
                                       GeneralHelpers.ExactMatch(.HasTaxExpense_NonUS, New Boolean?(False)),
                                       GeneralHelpers.ExactMatch(.HasTaxExpense_US, New Boolean?(False)),
                                       GeneralHelpers.ExactMatch(.IsNotValidNationality, New Boolean?(True)),
                                       (Not .NonUSExpenseYNAnswerIDComboBox.SelectedValue.HasValue OrElse
                                        Not GeneralHelpers.ExactMatch(.NonUSExpenseYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISYES), New Boolean?(True))),
                                       GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, New Boolean?(True)),
                                       (Not .USExpenseYNAnswerIDComboBox.SelectedValue.HasValue OrElse
                                        Not GeneralHelpers.ExactMatch(.USExpenseYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISYES), New Boolean?(True))))

                Return state  ' State representing the current data
            End With  ' End - Editing zone 18

        End Function

        ''' <summary>
        ''' Stores a new snapshot in _currentState, resets the state permissions of five controls,
        ''' applies the restriction rules, and then applies the permissions to those controls.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With _cfg.Fields  ' Start - Editing zone 19

                    _currentState = GetState()

                    ' Editing zone 19.1
                    .MainSaveButton.ControlPermissions.ResetState()
                    ' The rules below only ever set ReadOnly or Hidden and never loosen a
                    ' permission. Without these resets, nothing in this method would let a control
                    ' recover once its condition clears.
                    .NonUSExpenseYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .USExpenseYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .Main_AddTaxExpense_USExpenseButton.ControlPermissions.ResetState()
                    .Main_AddTaxExpense_NonUSExpenseButton.ControlPermissions.ResetState()

                    ' Every rule for a given control sets the same value, so their order does not
                    ' matter: a control is restricted if any of its conditions holds. For example,
                    ' the US add button is hidden when nationality is invalid, or the return is
                    ' final, or the US answer is not Yes, which includes no answer at all.
                    If _currentState.IsNotValidNationality Then .NonUSExpenseYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If _currentState.TaxReturnStatusID_IsFinal Then .NonUSExpenseYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If _currentState.IsNotValidNationality Then .USExpenseYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If _currentState.TaxReturnStatusID_IsFinal Then .USExpenseYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If _currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    If _currentState.IsNotValidNationality Then .Main_AddTaxExpense_USExpenseButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    If _currentState.TaxReturnStatusID_IsFinal Then .Main_AddTaxExpense_USExpenseButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    If _currentState.USExpenseYNAnswerID_IsNotYes Then .Main_AddTaxExpense_USExpenseButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    If _currentState.IsNotValidNationality Then .Main_AddTaxExpense_NonUSExpenseButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    If _currentState.NonUSExpenseYNAnswerID_IsNotYes Then .Main_AddTaxExpense_NonUSExpenseButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
                    If _currentState.TaxReturnStatusID_IsFinal Then .Main_AddTaxExpense_NonUSExpenseButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

                    ' End - Editing zone 19.1

                    ' Editing zone 19.2
                    .NonUSExpenseYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .USExpenseYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .Main_AddTaxExpense_USExpenseButton.ControlPermissions.ApplyPermissionType()
                    .Main_AddTaxExpense_NonUSExpenseButton.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                    ' End - Editing zone 19.2

                End With

            Catch se As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' The save proceeds only when the Save button is Modifiable and the binder's pre-save
        ''' returns True. The custom pre-save can then stop it, either by returning a failed result
        ''' (its message is shown if it has one) or by throwing.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)
            Dim bClose As Boolean = True

            With _cfg.Fields  ' Start - Editing zone 20

                If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Modifiable AndAlso
                    _cfg.DataBinder.Main_PreSave() Then
                    Try
                        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                        If Not _cfg.CustomMethodResult.Success Then
                            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                            Exit Sub
                        End If
                    Catch ex As Exception
                        ' An exception from the custom pre-save is logged and the save is
                        ' abandoned with a message.
                        MainForm.LogCustomMethodException(ex)
                        MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
                        Exit Sub
                    End Try
                    ' bClose is never changed from True, so only isSaved decides what happens
                    ' next. With close-on-save set, the dialog result becomes OK. If reset-on-save
                    ' is also set, the second If still reinitialises and refreshes the screen.
                    Dim isSaved As Boolean = _cfg.DataBinder.Main_Save
                    If isSaved And bClose Then
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                        ElseIf Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            ' The spawn parameters receive the field's current TaxReturnID, and
                            ' the screen is marked uninitialised. The following Refresh then
                            ' reloads the screen for that return.
                            _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                            _cfg.Refresh()
                        End If
                    End If
                    If isSaved And bClose AndAlso _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If

            End With  ' End - Editing zone 20
        End Sub

#End Region ' Main Loading

#Region " Cancel and close "

        ''' <summary>
        ''' Closes without checking the dirty flag, so this method never saves unsaved edits.
        ''' Setting the Cancel result first means the screen that opened this dialog sees Cancel and
        ''' skips its refresh, unless the result carries row version validation.
        ''' </summary>
        Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields  ' Start - Editing zone 21
                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With  ' End - Editing zone 21
        End Sub

#End Region ' Cancel and close

    End Class

End Namespace
