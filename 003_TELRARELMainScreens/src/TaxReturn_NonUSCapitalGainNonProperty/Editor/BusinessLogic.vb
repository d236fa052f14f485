#Region "Option Statements"

Option Explicit On

#End Region

#Region "Imports"

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxCapitalGain
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security

#End Region

Namespace TaxReturn_NonUSCapitalGainNonProperty.Editor

#Region "Class Definition"

    ''' <summary>
    ''' Event handling, state and permission logic for the editor screen; all screen data is reached
    ''' through the Configuration passed in.
    ''' </summary>
    Public Class BusinessLogic

#Region "Constructor"

        ''' <summary>
        ''' The configuration class holds all the variables, properties, events and methods
        ''' that pertain specifically to the screen or tab that the user is interacting with.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Private ReadOnly _cfg As Configuration

#End Region

#Region "Main"

#Region "Add Tax Capital Gain Button Click"
        ''' <summary>
        ''' This method handles the clicking of the Add Tax Capital Gain
        ''' button. It opens the Tax Capital Gain screen for the current tax return
        ''' and refreshes this screen unless the dialog was cancelled.
        ''' </summary>
        Public Sub MAIN_ADDTAXCAPITALGAINBUTTON_Click(sender As Object, e As EventArgs)

            Dim f As Fields = _cfg.Fields

            'Create and display the dialog, passing in the spawn parameters
            Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Main.Screens.TaxCapitalGain.Editor.Configuration),
                                            New Main.Screens.TaxCapitalGain.Editor.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID})

            ' While this screen has unsaved changes it is never refreshed, whatever the dialog
            ' returned.
            If _cfg.DataBinder.IsDirty Then
                Exit Sub
            Else
                'If the dialog was cancelled, exit, otherwise, refresh
                If result.Result = DialogResult.Cancel AndAlso Not result.HasRowVersionValidation Then
                    Exit Sub
                Else
                    _cfg.Refresh()
                End If
            End If

        End Sub
#End Region

#Region "Key Down"
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

            Try

                With _cfg

                    If e.KeyCode = Keys.F7 Then

                        ' F7 and F8 differ only in the Boolean passed to SelectNextControl.
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                    ElseIf e.KeyCode = Keys.F8 Then

                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    ElseIf e.KeyCode = Keys.F12 Then

                        _cfg.Fields.MainSaveButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.S Then

                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            ' Selecting the button moves focus off the current editor before the
                            ' save runs.
                            .Fields.MainSaveButton.Select()

                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then

                        _cfg.Fields.MainCancelButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.C Then

                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            ' Selecting the button moves focus off the current editor before
                            ' cancelling.
                            .Fields.MainCancelButton.Select()

                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If

                End With

            Catch ex As Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then
                    ' Any exception while handling a key aborts and closes the screen through
                    ' ScreenCriticalError.
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub
#End Region

#End Region

#Region "Grid"

#Region "Refresh"

        ''' <summary>
        ''' Refreshes the data for the specified grid
        ''' </summary>
        Public Sub RefreshGrids_MainTab(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)

            ' The grid is initialised only once; later calls skip straight to the state refresh.
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            'refresh the grid/s state
            _cfg.BusinessLogic.RefreshState_Grid()

            ' Reload the grid data only when the screen is not yet initialised, the grid is dirty
            ' or Grid_DATA is not valid. Otherwise the current rows are kept.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()

                ' After a reload the grid's dependency permission is set to Enabled.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If

        End Sub

#End Region

        ''' <summary>
        ''' Determines the state of all grids on the screen
        ''' </summary>
        Public Sub RefreshState_Grid()

            Try

                Dim f As Fields = _cfg.Fields

                Dim state As State = GetState()

                f.Grid.ControlPermissions.ResetState()

                ' Only an exact match with False disables the grid, so a missing HasTaxCapitalGain
                ' value leaves it enabled.
                If state.HasNoTaxCapitalGain Then
                    f.Grid.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If

            Catch ex As Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#Region "Grid Button Click"

        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

            Dim f As Fields = _cfg.Fields

            Select Case buttonName
                Case "GRID_EDITTAXCAPITALGAINBUTTON"

                    ' Rows without a TaxCapitalGainID are ignored.
                    If row.Value(Fields.Grid_Columns.TaxCapitalGainID) IsNot Nothing Then
                        'Create and display the dialog, passing in the spawn parameters

                        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Main.Screens.TaxCapitalGain.Editor.Configuration),
                                                    New Main.Screens.TaxCapitalGain.Editor.SpawnParameters With {.TaxCapitalGainID = row.Value(Fields.Grid_Columns.TaxCapitalGainID)})

                        'If the dialog was cancelled, exit
                        If result.Result = DialogResult.Cancel AndAlso Not result.HasRowVersionValidation Then

                            Exit Sub
                        Else
                            'refresh
                            _cfg.Refresh()

                        End If
                    Else
                        Exit Sub
                    End If

            End Select

        End Sub

        ''' <summary>
        ''' Handles grid row double click and checks permissions before calling button click
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="row">GridRow object of the clicked row</param>
        ''' <remarks></remarks>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

            Dim f As Fields = _cfg.Fields

            ' Double-click opens the editor when the edit button is enabled. It also opens it when
            ' the button is read-only, as long as the button is neither a data action nor modal.
            If (Fields.Grid_Columns.EditTaxCapitalGainButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) OrElse
                    (Fields.Grid_Columns.EditTaxCapitalGainButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
                       Not Fields.Grid_Columns.EditTaxCapitalGainButton.IsDataAction AndAlso
                       Not Fields.Grid_Columns.EditTaxCapitalGainButton.ControlPermissions.IsModal) Then

                Grid_ButtonClick(sender, "GRID_EDITTAXCAPITALGAINBUTTON", row)
            End If
        End Sub

#Region "Non-US_Capital_Gain_Non-Property YN Answer ID Combo Box Selected Value Changed"
        ''' <summary>
        ''' Combobox SelectedValueChanged will be called every time SelectedValue
        ''' is changed, including when it's programmatically set.
        ''' HandleEvents will only be enabled when the combobox is initialised
        ''' and the value is set by the user (ie. it will only be set to False
        ''' when SelectedValue is set programmatically).
        ''' </summary>
        Public Sub NonUSCapitalGainNonPropertyYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                Dim f As Fields = _cfg.Fields

                'Mark the current data as changed.
                _cfg.DataBinder.IsDirty = True

                ' Permissions come first, then state. RefreshState resets and reapplies the state
                ' permissions on the same controls.
                Main_RefreshControlPermissions(UserInteractionType.Changed)
                RefreshState()

            Catch ex As Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub
#End Region

#End Region

#Region "Main_RefreshControlPermissions"

#Region "Control Permissions Refresh Method"

        ''' <summary>
        ''' Set or reset the control permissions based on any state specific
        ''' functionality or a change to the data the screen refers to
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            Dim f As Fields = _cfg.Fields

            'Set to the default data permissions
            Dim modalPermission As PermissionType
            Dim customReadOnlyPermission As PermissionType

            'Keep the last dirty flag between calls
            Static previousIsDirty As Boolean
            ' Static keeps its value between calls on this instance and starts as False. The block
            ' below runs only when the dirty flag flips, so permissions set here stay until the
            ' next change of the flag.
            Dim currentIsDirty As Boolean = _cfg.DataBinder.IsDirty
            ' Always True here, so the save button is enabled exactly when the data is dirty.
            Dim ignoreDirtyFlag As Boolean = True

            'Set permissions & actions, updating when the dirty flag changes
            If currentIsDirty <> previousIsDirty Then
                previousIsDirty = currentIsDirty

                If currentIsDirty Then
                    ' While dirty, the combo box and the grid edit button become read-only and the
                    ' add button is disabled. Child dialogs that would refresh this screen cannot
                    ' then be opened over unsaved changes.
                    modalPermission = PermissionType.ReadOnly
                    customReadOnlyPermission = PermissionType.Disabled
                Else
                    modalPermission = PermissionType.Enabled
                    customReadOnlyPermission = PermissionType.Enabled
                End If


                'Row data permissions
                Select Case userInteractionType

                    ' The combo box is only locked when Opening or Refreshing, not on Changed. A
                    ' user's own change to it does not make it read-only.
                    Case UserInteractionType.Opening

                        f.NonUSCapitalGainNonPropertyYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalPermission

                    Case UserInteractionType.Refreshing

                        f.NonUSCapitalGainNonPropertyYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalPermission

                End Select

                f.Main_AddTaxCapitalGainButton.ControlPermissions.ModalPermissionType = customReadOnlyPermission

                Fields.Grid_Columns.EditTaxCapitalGainButton.ControlPermissions.ModalPermissionType = modalPermission

            End If


            If currentIsDirty AndAlso ignoreDirtyFlag Then
                f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            If Not currentIsDirty Then
                f.MainCancelButton.ResetCaption()
            Else
                ' The ampersand makes C the access key, matching the Alt+C handling in KeyDown.
                f.MainCancelButton.Caption = "&Cancel"
            End If

            'Modal state permissions
            f.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

            'grid permissions
            f.Grid.ApplyPermissionType()

        End Sub

#End Region

#End Region

#Region "State"
        ''' <summary>
        ''' Holds the state computed by the last RefreshState call. It is Nothing until RefreshState
        ''' has run.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property
        Private _currentState As State

        Protected Function GetState() As State

            With _cfg.Fields

                ' nonUSCapitalGainNonPropertyYNAnswerID_IsNotYes is True when nothing is selected,
                ' or when the selected row's ISYES is not exactly True.
                Return New State(
                    Add:=Not .TaxReturnID.HasValue,
                    Edit:=.TaxReturnID.HasValue,
                    hasNoTaxCapitalGain:=.HasTaxCapitalGain.ExactMatch(False),
                    isNotValidNationality:=.IsNotValidNationality.ExactMatch(True),
                    nonUSCapitalGainNonPropertyYNAnswerID_IsNotYes:=(Not .NonUSCapitalGainNonPropertyYNAnswerIDComboBox.SelectedValue.HasValue) OrElse (Not .NonUSCapitalGainNonPropertyYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES).ExactMatch(True)),
                    taxReturnStatusID_IsFinal:=.TaxReturnStatusID_IsFinal.ExactMatch(True))
            End With
        End Function

        ''' <summary>
        ''' This method determines the state of all controls
        ''' which might rely on it.
        ''' </summary>
        Public Sub RefreshState()

            'NOTE: Do not set control/component permissions in this method. All this
            'method should do is determine what state the screen is in, and set 
            'relevant state toggles. (You may also disable mouse/keyboard input and/or
            'create.paste grid rows etc. here if the action is nearly always required. 
            'Update RefreshControlPermissions if possible also though)

            Try

                Dim f As Fields = _cfg.Fields

                'Update the local variable (and from then on, use it instead
                '   of the getter function)
                _currentState = GetState()

                ' Reset first so a condition that no longer holds does not leave its earlier
                ' restriction in place. Several conditions may set the same value on one control,
                ' so their order does not matter.
                f.MainSaveButton.ControlPermissions.ResetState()
                f.NonUSCapitalGainNonPropertyYNAnswerIDComboBox.ControlPermissions.ResetState()
                f.Main_AddTaxCapitalGainButton.ControlPermissions.ResetState()

                If _currentState.IsNotValidNationality Then
                    f.NonUSCapitalGainNonPropertyYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    f.NonUSCapitalGainNonPropertyYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.IsNotValidNationality Then
                    f.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    f.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If _currentState.IsNotValidNationality Then
                    f.Main_AddTaxCapitalGainButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If _currentState.NonUSCapitalGainNonPropertyYNAnswerID_IsNotYes Then
                    f.Main_AddTaxCapitalGainButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    f.Main_AddTaxCapitalGainButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If

                ' Apply only after every condition has been evaluated, so each control is updated
                ' once with the combined result.
                f.NonUSCapitalGainNonPropertyYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                f.Main_AddTaxCapitalGainButton.ControlPermissions.ApplyPermissionType()
                f.MainSaveButton.ControlPermissions.ApplyPermissionType()

            Catch ex As Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub
#End Region

#End Region

#Region "MainSaveButton_Click"

        ''' <summary>
        ''' This method handles the primary saving of the screen. If the
        ''' user has read-only permissions on the save button (and hence in
        ''' place the rest of the screen) then nothing will occur. If a custom
        ''' method (found in CustomMethods > Main_PreSave) throws an error, the
        ''' screen will not save and a message will be displayed - otherwise, it
        ''' will run any code in Main_Save and save the screen. 
        ''' </summary>
        ''' <remarks>The default behaviour is to close the screen's dialog form on 
        ''' a successful save. This can be changed by altering the _cfg.IsCloseOnSave
        ''' property to be False - in this event, without reloading or resetting the
        ''' screen the save button's permissions will be reset to Read-only until such
        ''' time as the screen is marked dirty again, and the screen will remain as it
        ''' was.</remarks>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            'Store the success of all saves locally, to allow save processes to be successful or to fail 
            'independently. 
            Dim success As Boolean = True

            Dim f As Fields = _cfg.Fields

            ' Checked here as well as in KeyDown, so a direct call while save is not enabled does
            ' nothing.
            If f.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                'Save the screen
                If _cfg.DataBinder.Main_PreSave Then

                    'Call the premain save method to ensure all custom validation occurs.
                    Try
                        ' An exception from Main_PreSave is logged and the save is abandoned
                        ' without a message to the user.
                        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)

                        If Not _cfg.CustomMethodResult.Success Then

                            If _cfg.CustomMethodResult.HasMessage Then
                                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                            End If

                            Exit Sub
                        End If

                    Catch ex As Exception

                        MainForm.LogCustomMethodException(ex)

                        Exit Sub
                    End Try

                    Dim saveSuccess As Boolean = _cfg.DataBinder.Main_Save

                    ' success is never changed in this method, so the outcome depends only on
                    ' saveSuccess.
                    If saveSuccess And success Then

                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK

                        Else
                            ' Reinitialise and reload only when staying open without a reset. When
                            ' IsResetOnSave is set, the block below does the reload instead, even
                            ' after DialogResult has been set.
                            If Not _cfg.IsResetOnSave Then
                                _cfg.IsInitialised = False

                                ' Carry the saved TaxReturnID into the spawn parameters before
                                ' refreshing. A return first created by this save then reloads as
                                ' existing, because GetState treats a missing TaxReturnID as new.
                                _cfg.SpawnParameters.TaxReturnID = f.TaxReturnID

                                _cfg.Refresh()
                            End If
                        End If
                    End If

                    If saveSuccess And success Then
                        ' Runs regardless of IsCloseOnSave.
                        If _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False

                            _cfg.Refresh()
                        End If
                    End If
                End If
            End If


        End Sub

#End Region

#Region "CancelButton_Click"

        ''' <summary>
        ''' This method handles the cancelling of the screen's primary
        ''' dialog form, closing the screen with no changes made to the database.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            With _cfg
                With .Fields

                    ' Setting DialogResult to Cancel before closing lets callers of OpenDialog see
                    ' the cancel and skip their refresh.
                    _cfg.DialogForm.DialogResult = DialogResult.Cancel

                    _cfg.DialogForm.Close()

                End With
            End With

        End Sub

#End Region

    End Class

#End Region

End Namespace
