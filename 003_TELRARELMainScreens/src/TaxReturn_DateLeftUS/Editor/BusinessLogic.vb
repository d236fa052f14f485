' Drives the editor screen that records whether the taxpayer and spouse lived in the US, the
' departure date and text, and whether and when they returned. Control events arrive at handlers
' here, which clear dependent answers and set the shared DataBinder dirty flag. The handlers then
' recompute the Save/Cancel modal permissions and, when a Yes/No answer changes, rebuild the State
' snapshot and reapply state-based protection to each input. Everything reaches the screen through
' the Configuration passed to the constructor, whose IsAbortAndClose flag every handler sets on
' failure and checks afterwards to raise a critical error.
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.BusinessObjectHelpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_DateLeftUS.Editor

Public Class BusinessLogic

    ''' <summary>
    ''' Shared entry point to the screen's fields, data binder, dialog form and abort flag; every
    ''' method reads through it, so the constructor must receive a live Configuration.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Snapshot from the most recent RefreshState; it stays Nothing until RefreshState first runs,
    ''' because it is assigned nowhere else.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Lets other classes in the assembly read the last computed state without recomputing it; the
    ''' value changes only when RefreshState runs.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

#Region " Construction "

    ''' <summary>
    ''' Only stores config; no fields or permissions are touched here, so CurrentState is Nothing
    ''' until RefreshState is called.
    ''' </summary>
    Public Sub New(config As Configuration)

        _cfg = config

    End Sub

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' F7 and F8 move focus away from the active control, differing only in the Boolean passed to
    ''' SelectNextControl. F12 and F11 only highlight the Save and Cancel buttons, while Alt+S and
    ''' Alt+C actually run them.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' Alt+S is honoured only while Save's current permission is Enabled, so a
                    ' protected or unchanged form ignores the shortcut; MainSaveButton_Click
                    ' repeats the check before saving. The test reads as e.Alt And (KeyCode = S),
                    ' since = binds tighter than And.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select()
                        ' Focus is put on the button before the click handler is called directly
                        ' with Nothing for sender and args, neither of which MainSaveButton_Click
                        ' reads.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    ' CurrentPermissionType is checked here, though Main_RefreshControlPermissions
                    ' sets Cancel's modal permission to Enabled in every case.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        Catch ex As ScreenDataException
            ' ScreenDataException carries a parameter text and a user-facing message that are
            ' passed through; any other exception is recorded with only the exception itself.
            ' Every handler below repeats this pattern.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Runs on success too, so ScreenCriticalError fires whenever the shared abort flag is
            ' set, including a flag set inside a nested call such as RefreshState, whose own
            ' Finally has already reported it.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each pair of tests covers both the empty and the selected case, so any change of the
    ''' LivedInUS answer clears the departure date, departure text and US-return answer. A new
    ''' answer therefore always starts its dependent fields blank. RefreshState runs afterwards
    ''' because LivedInUSYNAnswerID_IsNotYes feeds the protection of those three fields.
    ''' </summary>
    Public Sub LivedInUSYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Example: switching from Yes to No leaves HasValue True, so the second test
                ' clears the date; clearing the combo to empty makes this first test clear it
                ' instead.
                If Not .LivedInUSYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .USDepartureDateDatePicker.Value = Nothing
                End If
                If .LivedInUSYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .USDepartureDateDatePicker.Value = Nothing
                End If
                If Not .LivedInUSYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .USDepartureTextTextBox.Value = Nothing
                End If
                If .LivedInUSYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .USDepartureTextTextBox.Value = Nothing
                End If
                If Not .LivedInUSYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .USReturnYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .LivedInUSYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .USReturnYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                'Codemith Integration: Mark the DataBinder dirty
                _cfg.DataBinder.IsDirty = True
                'Codemith Integration: Refresh the control permissions
                Main_RefreshControlPermissions(UserInteractionType.DataEntry)
                'Codemith Integration: Refresh the state
                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same clearing pattern for the spouse: any change of the spouse's LivedInUS answer blanks the
    ''' spouse departure date and return answer. State is then rebuilt because
    ''' SpouseLivedInUSYNAnswerID_IsNotYes protects both of them.
    ''' </summary>
    Public Sub SpouseLivedInUSYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If Not .SpouseLivedInUSYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .SpouseUSDepartureDateDatePicker.Value = Nothing
                End If
                If .SpouseLivedInUSYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .SpouseUSDepartureDateDatePicker.Value = Nothing
                End If
                If Not .SpouseLivedInUSYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .SpouseUSReturnYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .SpouseLivedInUSYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .SpouseUSReturnYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                'Codemith Integration: Mark the DataBinder dirty
                _cfg.DataBinder.IsDirty = True
                'Codemith Integration: Refresh the control permissions
                Main_RefreshControlPermissions(UserInteractionType.DataEntry)
                'Codemith Integration: Refresh the state
                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Dates and free text feed no State flag, since GetState reads only the Yes/No combos and
    ''' record-level fields. So these value handlers mark the binder dirty and refresh Save/Cancel
    ''' but skip RefreshState.
    ''' </summary>
    Public Sub SpouseUSDepartureDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                'Codemith Integration: Mark the DataBinder dirty
                _cfg.DataBinder.IsDirty = True
                'Codemith Integration: Refresh the control permissions
                Main_RefreshControlPermissions(UserInteractionType.DataEntry)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The spouse return date's own protection comes from SpouseUSReturnYNAnswerID_IsNotYes and
    ''' VersionNo_GreaterThan4, which this change cannot alter, so no state rebuild is needed.
    ''' </summary>
    Public Sub SpouseUSReturnDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                'Codemith Integration: Mark the DataBinder dirty
                _cfg.DataBinder.IsDirty = True
                'Codemith Integration: Refresh the control permissions
                Main_RefreshControlPermissions(UserInteractionType.DataEntry)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Any change of the spouse's return answer blanks the spouse return date, set or empty alike.
    ''' RefreshState then keeps the date protected unless the new answer's row has ISYES True and no
    ''' other rule applies.
    ''' </summary>
    Public Sub SpouseUSReturnYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If Not .SpouseUSReturnYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .SpouseUSReturnDateDatePicker.Value = Nothing
                End If
                If .SpouseUSReturnYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .SpouseUSReturnDateDatePicker.Value = Nothing
                End If
                'Codemith Integration: Mark the DataBinder dirty
                _cfg.DataBinder.IsDirty = True
                'Codemith Integration: Refresh the control permissions
                Main_RefreshControlPermissions(UserInteractionType.DataEntry)
                'Codemith Integration: Refresh the state
                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The departure date change only flags unsaved data; Save becomes Enabled on the first such
    ''' edit because Main_RefreshControlPermissions reads the dirty flag just set.
    ''' </summary>
    Public Sub USDepartureDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                'Codemith Integration: Mark the DataBinder dirty
                _cfg.DataBinder.IsDirty = True
                'Codemith Integration: Refresh the control permissions
                Main_RefreshControlPermissions(UserInteractionType.DataEntry)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each TextChanged call repeats the dirty flag and permission refresh; after the first
    ''' keystroke the result is the same each time.
    ''' </summary>
    Public Sub USDepartureTextTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                'Codemith Integration: Mark the DataBinder dirty
                _cfg.DataBinder.IsDirty = True
                'Codemith Integration: Refresh the control permissions
                Main_RefreshControlPermissions(UserInteractionType.DataEntry)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' USReturnYNAnswerID_IsNotYes and VersionNo_GreaterThan4, which protect this picker, do not
    ''' depend on its value, so no state recalculation is made here.
    ''' </summary>
    Public Sub USReturnDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                'Codemith Integration: Mark the DataBinder dirty
                _cfg.DataBinder.IsDirty = True
                'Codemith Integration: Refresh the control permissions
                Main_RefreshControlPermissions(UserInteractionType.DataEntry)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Any change of the taxpayer's return answer blanks the return date. After RefreshState the
    ''' date stays protected while the answer is empty or its row's ISYES is not True, or while
    ''' VersionNo_GreaterThan4 holds.
    ''' </summary>
    Public Sub USReturnYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If Not .USReturnYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .USReturnDateDatePicker.Value = Nothing
                End If
                If .USReturnYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .USReturnDateDatePicker.Value = Nothing
                End If
                'Codemith Integration: Mark the DataBinder dirty
                _cfg.DataBinder.IsDirty = True
                'Codemith Integration: Refresh the control permissions
                Main_RefreshControlPermissions(UserInteractionType.DataEntry)
                'Codemith Integration: Refresh the state
                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region " Sub Routines "

    ''' <summary>
    ''' Sets the modal layer of the Save and Cancel permissions from the binder's dirty flag alone,
    ''' separate from the state layer that RefreshState sets. Every data-entry handler calls it
    ''' right after setting IsDirty, so the buttons track unsaved edits.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        ' A Static local keeps its value between calls on the same instance; it is only brought in
        ' line with the current dirty flag here.
        Static lastIsDirty As Boolean

        With _cfg.Fields

            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim enableSave As Boolean = True

            If isDirty <> lastIsDirty Then
                lastIsDirty = isDirty
            End If

            ' With enableSave fixed at True, Save is Enabled exactly when the binder is dirty and
            ' Display otherwise; e.g. once a change handler sets IsDirty to True, Save becomes
            ' Enabled.
            If isDirty AndAlso enableSave Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Display
            End If

            ' A clean form restores the button's default caption. A dirty form uses "&Cancel",
            ' where the ampersand marks C as the access key, matching the Alt+C shortcut in
            ' KeyDown.
            If Not isDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel's modal permission is Enabled in both cases, so only its caption reflects the
            ' dirty flag.
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        End With

    End Sub

    ' Return the screen state for all relevant fields
    Protected Function GetState() As State

        With _cfg.Fields

            ' Arguments are positional, so their order must match the State constructor. Each
            ' IsNotYes flag is true when its combo has no selection or the selected row's ISYES
            ' column fails ExactMatch(True). OrElse skips SelectedDataRow when nothing is
            ' selected. Example: an empty combo gives True, a row with ISYES False gives True, a
            ' row with ISYES True gives False. The first two arguments are opposite views of
            ' whether TaxReturnID has a value.
            Return New State(Not .TaxReturnID.HasValue,
                             .TaxReturnID.HasValue,
                             .InclSpouse_IsNo.ExactMatch(True),
                             .IsNotValidNationality.ExactMatch(True),
                             .IsProformaLivedInUS.ExactMatch(True),
                             .IsProformaSpouseLivedInUS.ExactMatch(True),
                             Not .LivedInUSYNAnswerIDComboBox.SelectedValue.HasValue OrElse
                             Not .LivedInUSYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES).ExactMatch(True),
                             Not .SpouseLivedInUSYNAnswerIDComboBox.SelectedValue.HasValue OrElse
                             Not .SpouseLivedInUSYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES).ExactMatch(True),
                             Not .SpouseUSReturnYNAnswerIDComboBox.SelectedValue.HasValue OrElse
                             Not .SpouseUSReturnYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES).ExactMatch(True),
                             .TaxReturnStatusID_IsFinal.ExactMatch(True),
                             Not .USReturnYNAnswerIDComboBox.SelectedValue.HasValue OrElse
                             Not .USReturnYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES).ExactMatch(True),
                             .VersionNo.GreaterThan(4))
        End With

    End Function

    ''' <summary>
    ''' Rebuilds the state and derives each input's state-level permission in three phases: reset
    ''' every tracked control, mark Protected wherever a listed condition holds, then apply. Each
    ''' rule only ever sets Protected, so the order of the If blocks does not change the outcome,
    ''' and a control is protected when any of its conditions is true.
    ''' </summary>
    Public Sub RefreshState()

        'Purpose :  Used to determine the Screen 'state', enabling/disabling individual screen controls, based on relevant field values.
        'Notes   :  This value is often compared to the state of the current shown control(s). It is this state that is often used to
        '           enable/disable controls.

        Try

            With _cfg.Fields

                ' The snapshot is taken before any permission changes, so every rule below reads
                ' one consistent set of values, the same ones CurrentState then exposes.
                _currentState = GetState()

                'Codemith Integration : Property triggers - screen actions
                .MainSaveButton.ControlPermissions.ResetState()
                ' Every control whose StatePermissionType is set below is reset first, so the
                ' rules can only add Protected and never need to undo it.
                .LivedInUSYNAnswerIDComboBox.ControlPermissions.ResetState()
                .SpouseLivedInUSYNAnswerIDComboBox.ControlPermissions.ResetState()
                .SpouseUSDepartureDateDatePicker.ControlPermissions.ResetState()
                .SpouseUSReturnDateDatePicker.ControlPermissions.ResetState()
                .SpouseUSReturnYNAnswerIDComboBox.ControlPermissions.ResetState()
                .USDepartureDateDatePicker.ControlPermissions.ResetState()
                .USDepartureTextTextBox.ControlPermissions.ResetState()
                .USReturnDateDatePicker.ControlPermissions.ResetState()
                .USReturnYNAnswerIDComboBox.ControlPermissions.ResetState()

                ' The taxpayer's LivedInUS answer is locked for an invalid nationality, a
                ' pro-forma LivedInUS value, or a final tax return.
                If _currentState.IsNotValidNationality Then
                    .LivedInUSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.IsProformaLivedInUS Then
                    .LivedInUSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .LivedInUSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                ' Spouse inputs also lock when InclSpouse_IsNo holds; the spouse LivedInUS answer
                ' additionally locks on a pro-forma spouse value.
                If _currentState.InclSpouse_IsNo Then
                    .SpouseLivedInUSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.IsNotValidNationality Then
                    .SpouseLivedInUSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.IsProformaSpouseLivedInUS Then
                    .SpouseLivedInUSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .SpouseLivedInUSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.InclSpouse_IsNo Then
                    .SpouseUSDepartureDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.IsNotValidNationality Then
                    .SpouseUSDepartureDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.IsProformaSpouseLivedInUS Then
                    .SpouseUSDepartureDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                ' Example: with the spouse LivedInUS answer empty or No,
                ' SpouseLivedInUSYNAnswerID_IsNotYes is True, and the spouse departure date is
                ' Protected even if every other condition is false.
                If _currentState.SpouseLivedInUSYNAnswerID_IsNotYes Then
                    .SpouseUSDepartureDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .SpouseUSDepartureDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.InclSpouse_IsNo Then
                    .SpouseUSReturnDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.IsNotValidNationality Then
                    .SpouseUSReturnDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.SpouseUSReturnYNAnswerID_IsNotYes Then
                    .SpouseUSReturnDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .SpouseUSReturnDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                ' VersionNo_GreaterThan4 locks only the four return-side inputs, the spouse and
                ' taxpayer return answers and dates; departure fields and LivedInUS answers ignore
                ' it. Example: a VersionNo for which GreaterThan(4) holds protects all four,
                ' otherwise they are left to the other rules.
                If _currentState.VersionNo_GreaterThan4 Then
                    .SpouseUSReturnDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.InclSpouse_IsNo Then
                    .SpouseUSReturnYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.IsNotValidNationality Then
                    .SpouseUSReturnYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.SpouseLivedInUSYNAnswerID_IsNotYes Then
                    .SpouseUSReturnYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .SpouseUSReturnYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.VersionNo_GreaterThan4 Then
                    .SpouseUSReturnYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.IsNotValidNationality Then
                    .USDepartureDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.IsProformaLivedInUS Then
                    .USDepartureDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                ' The taxpayer's departure date and departure text both follow
                ' LivedInUSYNAnswerID_IsNotYes, but only the date also locks on a pro-forma
                ' LivedInUS value.
                If _currentState.LivedInUSYNAnswerID_IsNotYes Then
                    .USDepartureDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .USDepartureDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.IsNotValidNationality Then
                    .USDepartureTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.LivedInUSYNAnswerID_IsNotYes Then
                    .USDepartureTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .USDepartureTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.IsNotValidNationality Then
                    .USReturnDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .USReturnDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                ' The taxpayer's return date is gated by the return answer, not directly by
                ' LivedInUS. Changing LivedInUS still blanks the return answer in its handler,
                ' which makes USReturnYNAnswerID_IsNotYes True here.
                If _currentState.USReturnYNAnswerID_IsNotYes Then
                    .USReturnDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.VersionNo_GreaterThan4 Then
                    .USReturnDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.IsNotValidNationality Then
                    .USReturnYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.LivedInUSYNAnswerID_IsNotYes Then
                    .USReturnYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .USReturnYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.VersionNo_GreaterThan4 Then
                    .USReturnYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                ' Save's state layer locks for an invalid nationality or a final return, on top of
                ' the dirty-based modal layer set in Main_RefreshControlPermissions.
                If _currentState.IsNotValidNationality Then
                    .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Protected
                End If

                ' Permissions are applied only after every rule has run, so each control receives
                ' its combined result in one step.
                .LivedInUSYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseLivedInUSYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseUSDepartureDateDatePicker.ControlPermissions.ApplyPermissionType()
                .SpouseUSReturnDateDatePicker.ControlPermissions.ApplyPermissionType()
                .SpouseUSReturnYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .USDepartureDateDatePicker.ControlPermissions.ApplyPermissionType()
                .USDepartureTextTextBox.ControlPermissions.ApplyPermissionType()
                .USReturnDateDatePicker.ControlPermissions.ApplyPermissionType()
                .USReturnYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As ScreenDataException
            ' Same abort handling as the handlers; when a handler calls RefreshState, this Finally
            ' and the caller's both check the same flag.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#End Region

#Region " Main Form Button Click Event Handlers "

    ''' <summary>
    ''' Saves only when Save is Enabled and Main_PreSave approves. AndAlso keeps PreSave from
    ''' running when the button is not Enabled, so a direct call on an unchanged form does nothing.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

        Dim saveStatus As Boolean
        Dim savePass As Boolean = True

        With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave() Then
                ' A False saveStatus leaves the form as it is; none of the branches below run.
                saveStatus = _cfg.DataBinder.Main_Save()
                If saveStatus And savePass Then
                    ' A successful save has three outcomes. IsCloseOnSave sets DialogResult to OK.
                    ' Otherwise, without IsResetOnSave, the screen reloads the saved return. With
                    ' IsResetOnSave, the block below reloads without carrying the ID.
                    If _cfg.IsCloseOnSave = True Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK

                    Else
                        If Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            ' The current TaxReturnID is copied into the spawn parameters before
                            ' Refresh, so the reload is given the return just saved; IsInitialised
                            ' is set False first, as in the reset path below.
                            _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                            _cfg.Refresh()
                        End If
                    End If
                End If
                ' This test does not depend on IsCloseOnSave: with both flags set, DialogResult
                ' becomes OK and the screen is still reinitialised and refreshed. Example:
                ' IsCloseOnSave False with IsResetOnSave True skips the inner reload above and
                ' runs only this one. Exactly one Refresh follows a successful save, except when
                ' IsCloseOnSave is set without IsResetOnSave.
                If saveStatus And savePass AndAlso _cfg.IsResetOnSave = True Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Ends the dialog with Cancel regardless of the dirty flag or permissions; the permission
    ''' check lives in KeyDown for the Alt+C path, so a direct call always closes. sender and e are
    ''' not read.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            ' DialogResult is set before Close so the caller sees Cancel once the form has closed.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With

    End Sub

#End Region

End Class

End Namespace
