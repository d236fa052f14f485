' Runs an editor screen for a tax return's stimulus payment answers: three Yes/No combos, each
' with an amount box, plus a notice combo. Every control handler marks the data binder dirty and
' recomputes Save/Cancel permissions through Main_RefreshControlPermissions. The three Yes/No
' handlers also clear dependent values and call RefreshState, which snapshots the fields into a
' State through GetState and turns that snapshot into per-control visibility. Keyboard shortcuts
' and the Save and Cancel handlers act through the shared Configuration, and exceptions are
' recorded with SetAbortAndClose so each Finally block can report them through MainForm.
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers.GeneralHelpers

Namespace TaxReturn_IRSStimulusPayment.Editor
    ''' <summary>
    ''' All reads and writes of screen fields, the data binder, the dialog form and the abort flag
    ''' go through the Configuration passed to the constructor.
    ''' </summary>
    Public Class BusinessLogic
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Returns whatever RefreshState last computed; before the first RefreshState call it is
        ''' the field's default value.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return Me._currentState
            End Get
        End Property
        ''' <summary>
        ''' Only stores the configuration; nothing is read from it until a handler runs.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            Me._cfg = config
        End Sub

        #Region " EVENT HANDLERS "

        ''' <summary>
        ''' F7 and F8 pass False and True to SelectNextControl from the active control. F12 and F11
        ''' only highlight Save and Cancel, while Alt+S and Alt+C actually invoke them. Because =
        ''' binds tighter than And, the test is Alt together with KeyCode equal to S or C.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                With Me._cfg
                    Select Case e.KeyCode
                        Case Keys.F7
                            Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, False)
                        Case Keys.F8
                            Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, True)
                        Case Keys.F12
                            Me._cfg.Fields.MainSaveButton.Highlight()
                        Case Else
                            ' Alt+S is checked before the nested Select, and Exit Select then
                            ' skips the Cancel branch entirely.
                            If e.Alt And e.KeyCode = Keys.S Then
                                ' The shortcut respects the button's current permission, so Alt+S
                                ' does nothing while Save is read-only or hidden.
                                If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.VISIBLEANDENABLED Then
                                    .Fields.MainSaveButton.Select()
                                    ' Calls the click handler directly with no sender or args;
                                    ' MainSaveButton_Click checks the permission again itself.
                                    .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                                End If
                                Exit Select
                            End If
                            Select Case e.KeyCode
                                Case Keys.F11
                                    Me._cfg.Fields.MainCancelButton.Highlight()
                                Case Else
                                    If e.Alt And e.KeyCode = Keys.C Then
                                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.VISIBLEANDENABLED Then
                                            .Fields.MainCancelButton.Select()
                                            ' Cancel closes the dialog immediately, even when
                                            ' there are unsaved edits.
                                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                                        End If
                                        Exit Select
                                    End If
                            End Select
                    End Select
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException carries parameter text and a user-facing message, so these
                ' are passed on separately; other exceptions pass only the exception.
                Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                ' Runs whenever the configuration is flagged to abort, whether or not the flag was
                ' set in this call.
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
            End Try
        End Sub

#Region " Control Events "

        ''' <summary>
        ''' Changing the notice answer affects no other field, so this handler only marks the data
        ''' dirty and refreshes Save/Cancel without recomputing State.
        ''' </summary>
        Public Sub IRSNotice1444YNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With Me._cfg.Fields
                    Me._cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Editor)
                End With
            Catch spe As ScreenDataException
                Me._cfg.SetAbortAndClose(spe, spe.Message, spe.ParameterText, spe.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Amount edits only mark the data dirty; visibility does not depend on amounts, so
        ''' RefreshState is not called.
        ''' </summary>
        Public Sub IRSStimulus2ndPaymentAmtTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With Me._cfg.Fields
                    Me._cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Editor)
                End With
            Catch spe As ScreenDataException
                Me._cfg.SetAbortAndClose(spe, spe.Message, spe.ParameterText, spe.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
            End Try
        End Sub

        Public Sub IRSStimulus2ndPaymentYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With Me._cfg.Fields
                    Dim initialIRSStimulus2ndPaymentYNAnswerID As Integer? = Me._cfg.Fields.IRSStimulus2ndPaymentYNAnswerIDComboBox.SelectedValue
                    If initialIRSStimulus2ndPaymentYNAnswerID Is Nothing Then Me._cfg.Fields.IRSNotice1444YNAnswerIDComboBox.SelectedValue = Nothing
                    If Me._cfg.Fields.IRSStimulus2ndPaymentYNAnswerIDComboBox.SelectedValue IsNot Nothing Then Me._cfg.Fields.IRSNotice1444YNAnswerIDComboBox.SelectedValue = Nothing
                    If Me._cfg.Fields.IRSStimulus2ndPaymentYNAnswerIDComboBox.SelectedValue Is Nothing Then Me._cfg.Fields.IRSStimulus2ndPaymentAmtTextBox.Value = Nothing
                    If Me._cfg.Fields.IRSStimulus2ndPaymentYNAnswerIDComboBox.SelectedValue IsNot Nothing Then Me._cfg.Fields.IRSStimulus2ndPaymentAmtTextBox.Value = Nothing
                    Me._cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Editor)
                    ' Must follow the clearing above so that GetState sees the new answer when it
                    ' decides whether the amount and notice controls stay visible.
                    Me.RefreshState()
                End With
            Catch spe As ScreenDataException
                Me._cfg.SetAbortAndClose(spe, spe.Message, spe.ParameterText, spe.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
            End Try
        End Sub

        Public Sub IRSStimulus3rdPaymentAmtTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With Me._cfg.Fields
                    Me._cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Editor)
                End With
            Catch spe As ScreenDataException
                Me._cfg.SetAbortAndClose(spe, spe.Message, spe.ParameterText, spe.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Follows the same pattern as the second-payment handler: the notice answer and the third
        ''' amount are cleared for any new selection, then permissions and State are recomputed.
        ''' </summary>
        Public Sub IRSStimulus3rdPaymentYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With Me._cfg.Fields
                    Dim initialIRSStimulus3rdPaymentYNAnswerID As Integer? = Me._cfg.Fields.IRSStimulus3rdPaymentYNAnswerIDComboBox.SelectedValue
                    If initialIRSStimulus3rdPaymentYNAnswerID Is Nothing Then Me._cfg.Fields.IRSNotice1444YNAnswerIDComboBox.SelectedValue = Nothing
                    If Me._cfg.Fields.IRSStimulus3rdPaymentYNAnswerIDComboBox.SelectedValue IsNot Nothing Then Me._cfg.Fields.IRSNotice1444YNAnswerIDComboBox.SelectedValue = Nothing
                    If Me._cfg.Fields.IRSStimulus3rdPaymentYNAnswerIDComboBox.SelectedValue Is Nothing Then Me._cfg.Fields.IRSStimulus3rdPaymentAmtTextBox.Value = Nothing
                    If Me._cfg.Fields.IRSStimulus3rdPaymentYNAnswerIDComboBox.SelectedValue IsNot Nothing Then Me._cfg.Fields.IRSStimulus3rdPaymentAmtTextBox.Value = Nothing
                    Me._cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Editor)
                    Me.RefreshState()
                End With
            Catch spe As ScreenDataException
                Me._cfg.SetAbortAndClose(spe, spe.Message, spe.ParameterText, spe.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
            End Try
        End Sub

        Public Sub IRSStimulusPaymentAmtTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With Me._cfg.Fields
                    Me._cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Editor)
                End With
            Catch spe As ScreenDataException
                Me._cfg.SetAbortAndClose(spe, spe.Message, spe.ParameterText, spe.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Follows the same pattern for the first payment, clearing the notice answer and
        ''' IRSStimulusPaymentAmtTextBox before recomputing State.
        ''' </summary>
        Public Sub IRSStimulusPaymentYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With Me._cfg.Fields
                    Dim initialIRSStimulusPaymentYNAnswerID As Integer? = Me._cfg.Fields.IRSStimulusPaymentYNAnswerIDComboBox.SelectedValue
                    If initialIRSStimulusPaymentYNAnswerID Is Nothing Then Me._cfg.Fields.IRSNotice1444YNAnswerIDComboBox.SelectedValue = Nothing
                    If Me._cfg.Fields.IRSStimulusPaymentYNAnswerIDComboBox.SelectedValue IsNot Nothing Then Me._cfg.Fields.IRSNotice1444YNAnswerIDComboBox.SelectedValue = Nothing
                    If Me._cfg.Fields.IRSStimulusPaymentYNAnswerIDComboBox.SelectedValue Is Nothing Then Me._cfg.Fields.IRSStimulusPaymentAmtTextBox.Value = Nothing
                    If Me._cfg.Fields.IRSStimulusPaymentYNAnswerIDComboBox.SelectedValue IsNot Nothing Then Me._cfg.Fields.IRSStimulusPaymentAmtTextBox.Value = Nothing
                    Me._cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Editor)
                    Me.RefreshState()
                End With
            Catch spe As ScreenDataException
                Me._cfg.SetAbortAndClose(spe, spe.Message, spe.ParameterText, spe.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
            End Try
        End Sub


#End Region

#End Region

#Region " PERMISSIONS "

        ''' <summary>
        ''' Sets the Modal layer of permissions, separate from the State layer written by
        ''' RefreshState. Save is enabled only while the binder is dirty; otherwise it is read-only.
        ''' Cancel is always visible and enabled.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' A Static local in an instance method keeps its value between calls on the same
            ' BusinessLogic instance.
            Static lastKnownIsDirty As Boolean
            With Me._cfg.Fields
                Dim currentIsDirty As Boolean = Me._cfg.DataBinder.IsDirty
                ' Fixed at True, so the Save decision below depends only on the dirty flag.
                Dim isNotNew As Boolean = True
                ' True on any change of the dirty flag in either direction; lastKnownIsDirty then
                ' follows the current value.
                Dim isDirtyToNotDirty As Boolean = currentIsDirty <> lastKnownIsDirty
                If isDirtyToNotDirty Then lastKnownIsDirty = currentIsDirty
                If currentIsDirty AndAlso isNotNew Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.VISIBLEANDENABLED
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.VISIBLEANDENABLEDREADONLY
                End If
                If Not currentIsDirty Then
                    ' Restores the button's default caption when nothing has been edited.
                    .MainCancelButton.ResetCaption()
                Else
                    ' The ampersand makes C the access key, which matches the Alt+C shortcut
                    ' handled in KeyDown.
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.VISIBLEANDENABLED

            End With
        End Sub

#End Region
        ''' <summary>
        ''' Builds a State from the constructor arguments in this order: new and not-new flags for
        ''' TaxReturnID; true when none of the three payments is Yes; then not-Yes flags for the
        ''' second, third and first payments; the nationality and final-status flags; and whether
        ''' TaxYear is 2020 or 2021.
        ''' </summary>
        Protected Function GetState() As State
            With Me._cfg.Fields
                Dim taxReturnID_IsNew As Boolean = Not (.TaxReturnID.HasValue)
                Dim taxReturnID_IsNotNew As Boolean = (.TaxReturnID.HasValue)
                ' An answer counts as not Yes when no value is selected or when the selected row's
                ' ISYES column is not True. For example, if the first payment is Yes and the other
                ' two are blank, the third argument is False while the second- and third-payment
                ' flags are True. OrElse keeps SelectedDataRow from being read when nothing is
                ' selected.
                Return New State(taxReturnID_IsNew, taxReturnID_IsNotNew, (Not .IRSStimulusPaymentYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not ExactMatch(.IRSStimulusPaymentYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)) AndAlso (Not .IRSStimulus2ndPaymentYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not ExactMatch(.IRSStimulus2ndPaymentYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)) AndAlso (Not .IRSStimulus3rdPaymentYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not ExactMatch(.IRSStimulus3rdPaymentYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)), (Not .IRSStimulus2ndPaymentYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not ExactMatch(.IRSStimulus2ndPaymentYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)), (Not .IRSStimulus3rdPaymentYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not ExactMatch(.IRSStimulus3rdPaymentYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)), (Not .IRSStimulusPaymentYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not ExactMatch(.IRSStimulusPaymentYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)), ExactMatch(.IsNotValidNationality, True), ExactMatch(.TaxReturnStatusID_IsFinal, True), ExactMatch(.TaxYear, 2020), ExactMatch(.TaxYear, 2021))
            End With
        End Function

        ''' <summary>
        ''' Resetting every affected control before applying the conditions ensures that a condition
        ''' which no longer holds stops hiding its control; ApplyPermissionType then pushes the
        ''' result to the UI.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With Me._cfg.Fields
                    ' The snapshot is stored before any rule reads it, and CurrentState exposes
                    ' the same value to other code.
                    Me._currentState = Me.GetState()
                    .MainSaveButton.ControlPermissions.ResetState()
                    .IRSNotice1444YNAnswerIDComboBox.ControlPermissions.ResetState()
                    .IRSStimulus2ndPaymentAmtTextBox.ControlPermissions.ResetState()
                    .IRSStimulus2ndPaymentYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .IRSStimulus3rdPaymentAmtTextBox.ControlPermissions.ResetState()
                    .IRSStimulus3rdPaymentYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .IRSStimulusPaymentAmtTextBox.ControlPermissions.ResetState()
                    .IRSStimulusPaymentYNAnswerIDComboBox.ControlPermissions.ResetState()
                    ' Each rule can only hide a control, never show one, so the order of the rules
                    ' does not matter; a control stays visible only if none of its conditions
                    ' hold.
                    If Me._currentState.HasNoIRSStimulusPayment Then .IRSNotice1444YNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.IsNotValidNationality Then .IRSNotice1444YNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.TaxReturnStatusID_IsFinal Then .IRSNotice1444YNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    ' An amount box is hidden unless its own answer is Yes, and it is also hidden
                    ' for an invalid nationality or a final return.
                    If Me._currentState.IRSStimulus2ndPaymentYNAnswerID_IsNotYes Then .IRSStimulus2ndPaymentAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.IsNotValidNationality Then .IRSStimulus2ndPaymentAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.TaxReturnStatusID_IsFinal Then .IRSStimulus2ndPaymentAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.IsNotValidNationality Then .IRSStimulus2ndPaymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.TaxReturnStatusID_IsFinal Then .IRSStimulus2ndPaymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.TaxYearEquals2021 Then .IRSStimulus2ndPaymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.IRSStimulus3rdPaymentYNAnswerID_IsNotYes Then .IRSStimulus3rdPaymentAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.IsNotValidNationality Then .IRSStimulus3rdPaymentAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.TaxReturnStatusID_IsFinal Then .IRSStimulus3rdPaymentAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.IsNotValidNationality Then .IRSStimulus3rdPaymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.TaxReturnStatusID_IsFinal Then .IRSStimulus3rdPaymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.TaxYearEquals2020 Then .IRSStimulus3rdPaymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.IRSStimulusPaymentYNAnswerID_IsNotYes Then .IRSStimulusPaymentAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.IsNotValidNationality Then .IRSStimulusPaymentAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.TaxReturnStatusID_IsFinal Then .IRSStimulusPaymentAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.IsNotValidNationality Then .IRSStimulusPaymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.TaxReturnStatusID_IsFinal Then .IRSStimulusPaymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.TaxYearEquals2021 Then .IRSStimulusPaymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    ' This State-layer rule can hide Save even when Main_RefreshControlPermissions
                    ' has enabled it through the Modal layer.
                    If Me._currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    If Me._currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.NOTVISIBLEOREDITABLE
                    .IRSNotice1444YNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .IRSStimulus2ndPaymentAmtTextBox.ControlPermissions.ApplyPermissionType()
                    .IRSStimulus2ndPaymentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .IRSStimulus3rdPaymentAmtTextBox.ControlPermissions.ApplyPermissionType()
                    .IRSStimulus3rdPaymentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .IRSStimulusPaymentAmtTextBox.ControlPermissions.ApplyPermissionType()
                    .IRSStimulusPaymentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch spe As ScreenDataException
                Me._cfg.SetAbortAndClose(spe, spe.Message, spe.ParameterText, spe.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Written only by RefreshState.
        ''' </summary>
        Private _currentState As State

#Region " MAIN SAVE BUTTON CLICK "

        ''' <summary>
        ''' Saves only when Save's current permission is VISIBLEANDENABLED and Main_PreSave returns
        ''' True. After a successful Main_Save, IsCloseOnSave ends the dialog with OK; otherwise,
        ''' unless IsResetOnSave is set, the screen reinitialises on the current TaxReturnID.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Always True here, so the outcome depends only on saveSuccess and the configuration
            ' flags.
            Dim mayClose As Boolean = True
            With Me._cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.VISIBLEANDENABLED Then
                    If Me._cfg.DataBinder.Main_PreSave Then
                        Dim saveSuccess As Boolean = Me._cfg.DataBinder.Main_Save
                        If saveSuccess And mayClose Then
                            If Me._cfg.IsCloseOnSave Then
                                Me._cfg.DialogForm.DialogResult = DialogResult.OK
                            ElseIf Not Me._cfg.IsResetOnSave Then
                                Me._cfg.IsInitialised = False
                                ' Copies the current TaxReturnID into the spawn parameters so that
                                ' the Refresh after IsInitialised is cleared reloads that return.
                                Me._cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                                Me._cfg.Refresh()
                            End If
                        End If
                        ' Runs separately from the branch above, so if both IsCloseOnSave and
                        ' IsResetOnSave are set, the dialog result is set to OK and the screen is
                        ' also reset.
                        If saveSuccess And mayClose AndAlso Me._cfg.IsResetOnSave Then
                            Me._cfg.IsInitialised = False
                            Me._cfg.Refresh()
                        End If
                    End If
                End If
            End With
        End Sub

#End Region

#Region " MAIN CANCEL BUTTON CLICK "

        ''' <summary>
        ''' Sets the Cancel dialog result before closing, so the caller sees Cancel regardless of
        ''' whether anything was edited or saved.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With Me._cfg.Fields
                Me._cfg.DialogForm.DialogResult = DialogResult.Cancel
                Me._cfg.DialogForm.Close()
            End With
        End Sub

#End Region
    End Class
End Namespace
