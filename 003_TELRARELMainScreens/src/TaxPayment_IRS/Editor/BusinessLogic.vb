' Runs the event logic for a tax payment editor dialog. It reacts to keystrokes and field edits,
' loads flags from the selected tax return, decides which controls can be edited, and carries out
' save, cancel and delete. Each field-change handler marks the data binder dirty and then calls
' Main_RefreshControlPermissions, which combines that dirty flag with Main_IsValid to decide
' whether Save is enabled. RefreshState builds a State from the loaded flags through GetState,
' lowers chosen controls to view-only and then applies the permissions. Every member works through
' the Configuration passed to the constructor, and every failure goes to SetAbortAndClose and
' then, when the abort flag is set, to MainForm.ScreenCriticalError.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Structures

Namespace TaxPayment_IRS.Editor
    ''' <summary>
    ''' Holds no screen data of its own: every member reads fields, the data binder and the dialog
    ''' form through _cfg each time it runs, so values always reflect the live screen.
    ''' </summary>
    Public Class BusinessLogic
        ''' <summary>
        ''' Assigned once in the constructor and never replaced, so every handler sees the same
        ''' fields, binder and dialog form.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Provides dynamic access to specific portions of the Screens structures. Access the members/sub-members using "Dot Notation".
        ''' </summary>
        ''' <value>State</value>
        ''' <returns>The <see cref="State"/> object that exposes the Screens structures.</returns>
        ''' <remarks>
        ''' Consider this property a "Dynamic Window" into the Editor Screen States.  These are not static read-only values, but rather, these values are volatile, and often change with program execution.  Be sure to consult these values when performing actions or operations, and any others with End to End (E2E) troubleshooting and analysis.
        ''' </remarks>
        Friend ReadOnly Property CurrentState As State

        ''' <summary>
        ''' Only stores the configuration and touches no controls, so _cfg.Fields has to be
        ''' available before any handler here is invoked.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
#Region "Key Press Events"

        ''' <summary>
        ''' Key Down press action events for Alt+Key, F7, F8, F11, and F12 key press events.
        ''' </summary>
        ''' <param name="e">The <see cref="KeyEventArgs"/> instance containing the event data.</param>
        ''' <remarks>
        ''' <para>Implemented BusinessLogic Action Operations:
        ''' <list type="bullet">
        ''' <item>F7, F8 - move the focus between the screen's controls.</item>
        ''' <item>F12 highlights the Save button; Alt+S performs a Save action.</item>
        ''' <item>F11 highlights the Cancel button; Alt+C exits the screen.</item>
        ''' </list>
        ''' </para>
        ''' </remarks>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            ' Taken once before the Try so that every branch reads controls from the same Fields
            ' instance.
            Dim f As Fields = _cfg.Fields

            Try
                With _cfg
                    ' F7 and F8 make the same call and differ only in the Boolean passed with the
                    ' active control, so the two keys step focus in opposite directions.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    ElseIf e.KeyCode = Keys.F12 Then
                        ' F12 only highlights Save and does not save; saving is left to Alt+S or a
                        ' click.
                        f.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' Alt+S acts only while Save's current permission is Edit, so a disabled
                        ' or view-only Save ignores the shortcut; MainSaveButton_Click checks the
                        ' same permission again.
                        If f.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                            f.MainSaveButton.Select()
                            ' The click handler is called directly with Nothing for sender and
                            ' args, which is harmless because it reads neither.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then
                        ' Like F12, F11 only highlights the Cancel button and does not close the
                        ' screen.
                        f.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        ' Alt+C follows the same permission gate as Alt+S;
                        ' Main_RefreshControlPermissions always sets Cancel's modal permission to
                        ' Edit.
                        If f.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                            f.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                    End If
                End With

            Catch ex As ScreenDataException
                ' A ScreenDataException passes its message, parameter text and user message along,
                ' while the generic catch below passes only the exception itself.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_IRS\TaxPayment_IRS.Editor\BusinessLogic.vb", "KeyDown")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_IRS\TaxPayment_IRS.Editor\BusinessLogic.vb", "KeyDown")
            Finally
                ' This runs whether or not this call threw, so an abort flag set earlier still
                ' leads to the critical-error routine here.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region "Event Actions"

        ''' <summary>
        ''' Reloads four flags from the TaxReturn_Simple data for the chosen return. Each lookup
        ''' makes its own Get call. When TaxReturnID is Nothing, the Boolean flags fall back to
        ''' False and VersionNo to Nothing. This handler neither marks the binder dirty nor
        ''' refreshes permissions.
        ''' </summary>
        Public Sub TaxReturnID_TextChanged(sender As Object, e As EventArgs)
            Dim f As Fields = _cfg.Fields

            Try
                If f.TaxReturnID IsNot Nothing Then
                    f.InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(f.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
                Else
                    f.InclSpouse_IsNo = False
                End If

                If f.TaxReturnID IsNot Nothing Then
                    f.IsVersion2OrGreater = RENNONOR.DataLayer.TaxReturn_Simple.Get(f.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.ISVERSION2ORGREATER, True)
                Else
                    f.IsVersion2OrGreater = False
                End If
                ' Must run after IsVersion2OrGreater is assigned above, because the label caption
                ' it sets reads that flag.
                IsVersion2OrGreater_TextChanged(sender, e)

                If f.TaxReturnID IsNot Nothing Then
                    f.TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(f.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                Else
                    f.TaxReturnStatusID_IsFinal = False
                End If

                If f.TaxReturnID IsNot Nothing Then
                    ' VersionNo is a nullable Integer, so with no return it is cleared to Nothing
                    ' rather than zero; GetState later compares it with 1.
                    f.VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(f.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO, True)
                Else
                    f.VersionNo = Nothing
                End If

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_IRS\TaxPayment_IRS.Editor\BusinessLogic.vb", "TaxReturnID_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_IRS\TaxPayment_IRS.Editor\BusinessLogic.vb", "TaxReturnID_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub PaymentBasisTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Dim f As Fields = _cfg.Fields

            Try
                ' IsDirty is set before the refresh because Main_RefreshControlPermissions reads
                ' it to decide whether Save is enabled and what the Cancel caption says.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.MiscellaneousEvent)

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_IRS\TaxPayment_IRS.Editor\BusinessLogic.vb", "PaymentBasisTypeIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_IRS\TaxPayment_IRS.Editor\BusinessLogic.vb", "PaymentBasisTypeIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub TaxAmtTextBox_TextChanged(sender As Object, e As EventArgs)
            Dim f As Fields = _cfg.Fields

            Try
                ' Same pattern as the payment basis handler: mark dirty first, then recompute
                ' Save, Cancel and Delete.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.MiscellaneousEvent)

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_IRS\TaxPayment_IRS.Editor\BusinessLogic.vb", "TaxAmtTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_IRS\TaxPayment_IRS.Editor\BusinessLogic.vb", "TaxAmtTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub TaxDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Dim f As Fields = _cfg.Fields

            Try
                ' A date change follows the same dirty-then-refresh order, so a change that makes
                ' the form valid enables Save at once.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.MiscellaneousEvent)

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_IRS\TaxPayment_IRS.Editor\BusinessLogic.vb", "TaxDateDatePicker_ValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_IRS\TaxPayment_IRS.Editor\BusinessLogic.vb", "TaxDateDatePicker_ValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Dim f As Fields = _cfg.Fields

            Try
                ' The joint-type combo uses the same dirty-then-refresh sequence as the other
                ' field handlers.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.MiscellaneousEvent)

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_IRS\TaxPayment_IRS.Editor\BusinessLogic.vb", "TSJTypeIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_IRS\TaxPayment_IRS.Editor\BusinessLogic.vb", "TSJTypeIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The asterisk marks Reason for Payment as required only for version 2 or later returns,
        ''' matching Main_IsValid, which demands a payment basis only in that case.
        ''' </summary>
        Public Sub IsVersion2OrGreater_TextChanged(sender As Object, e As EventArgs)
            Dim f As Fields = _cfg.Fields

            Try
                If f.IsVersion2OrGreater Then
                    f.PaymentBasisTypeIDComboBox_Label.Caption = "Reason for Payment: *"
                Else
                    f.PaymentBasisTypeIDComboBox_Label.Caption = "Reason for Payment: "
                End If

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_IRS\TaxPayment_IRS.Editor\BusinessLogic.vb", "IsVersion2OrGreater_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_IRS\TaxPayment_IRS.Editor\BusinessLogic.vb", "IsVersion2OrGreater_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region "Refresh Control Permissions"

        '''<summary>
        '''  Refresh the Main GUI controls to reflect Permission assignments and other user interaction changes.
        ''' </summary>
        ''' <param name="userInteractionType">The kind of user interaction that caused the refresh.</param>
        ''' <param name="gridName">Provided by the calling routine context.</param>

        Private ne As Boolean
        ''' <summary>
        ''' Recomputes Save, Cancel and Delete from dirtiness, validity and whether a TaxPaymentID
        ''' exists. Example: dirty with TaxAmt empty makes Main_IsValid return False, so Save is
        ''' Disabled; dirty with every required value present makes Save Edit.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            Dim f As Fields = _cfg.Fields
            ' The dirty flag is read once so that every decision below uses the same value.
            Dim d As Boolean = _cfg.DataBinder.IsDirty
            Dim v As Boolean = True

            If Not Main_IsValid() Then v = False

            If d <> ne Then ne = d

            If d AndAlso v Then
                f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
            Else
                f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' While nothing has changed, Cancel shows its reset caption; once dirty it reads
            ' "&Cancel", where the ampersand marks C as the mnemonic key.
            If Not d Then
                f.MainCancelButton.ResetCaption()
            Else
                f.MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel is always left editable, so the user can always leave the screen whatever the
            ' validity.
            f.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit

            ' Delete is enabled only when TaxPaymentID is set, so a record with no TaxPaymentID
            ' cannot be deleted.
            If f.TaxPaymentID IsNot Nothing Then
                f.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
            Else
                f.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If
        End Sub

        ''' <summary>
        ''' Returns False at the first missing required value, otherwise True. Example: with
        ''' IsVersion2OrGreater False and no payment basis chosen, but with return, amount, date and
        ''' joint type all set, the result is True.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            Dim f As Fields = _cfg.Fields

            If f.TaxReturnID Is Nothing Then Return False
            ' The payment basis is required only when IsVersion2OrGreater is set and True; a
            ' Nothing or False flag skips this check.
            If f.IsVersion2OrGreater IsNot Nothing AndAlso f.IsVersion2OrGreater Then If f.PaymentBasisTypeIDComboBox.SelectedValue Is Nothing AndAlso f.IsVersion2OrGreater IsNot Nothing Then Return False
            If f.TaxAmtTextBox.Value Is Nothing Then Return False
            If f.TaxDateDatePicker.Value Is Nothing Then Return False
            If f.TSJTypeIDComboBox.SelectedValue Is Nothing Then Return False

            Return True
        End Function

#End Region

#Region "UserInteractionType.RefreshStates"

        ''' <summary>
        ''' Returns a <see cref="State"/> instance configured for the current state.
        ''' </summary>
        ''' <returns>State</returns>
        ''' <remarks>
        ''' Note: Uses ExactMatch to support comparing nullable values to True, False, and Nothing.
        ''' </remarks>
        Protected Function GetState() As State
            ' The State arguments are, in order: no TaxPaymentID, a TaxPaymentID present, and
            ' three ExactMatch tests. Example: VersionNo 2 gives False for the last argument and
            ' VersionNo 1 gives True.
            Dim f As Fields = _cfg.Fields
            GetState = New State(f.TaxPaymentID Is Nothing, _
                                 f.TaxPaymentID IsNot Nothing, _
                                 ExactMatch(f.InclSpouse_IsNo, True), _
                                 ExactMatch(f.TaxReturnStatusID_IsFinal, True), _
                                 ExactMatch(f.VersionNo, 1))
        End Function

        ''' <summary>
        ''' Rebuilds the state, clears each listed control's permission state, sets view-only
        ''' markers, then applies them. The Cancel button is not included here, so its permission
        ''' comes only from Main_RefreshControlPermissions.
        ''' </summary>
        Public Sub RefreshState()
            Dim f As Fields = _cfg.Fields

            Try
                ' Forced a refresh of the currentState.

                _currentState = GetState()

                ' Initialize the ControlPermissionsBase instance for each control.
                f.MainSaveButton.ControlPermissions.ResetState()
                ' Every control marked or applied below is reset first, so markers left over from
                ' an earlier state do not carry into this one.
                f.MainDeleteButton.ControlPermissions.ResetState()
                f.PaymentBasisTypeIDComboBox.ControlPermissions.ResetState()
                f.TaxAmtTextBox.ControlPermissions.ResetState()
                f.TaxDateDatePicker.ControlPermissions.ResetState()
                f.TSJTypeIDComboBox.ControlPermissions.ResetState()

                ' Build State markers for each control.
                ' NOTE: Order is important, put the most dependent controls first and work to the least.
                ' Set the minimum State markers for all the branches to set. If the control is not involved in a branch, it doesn't need a marker here.
                If CurrentState.Edit Then f.PaymentBasisTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
                ' Each condition can only set View, so when several hold the result is the same;
                ' the combo is locked when editing, when the return is final or when VersionNo
                ' equals 1.
                If CurrentState.TaxReturnStatusID_IsFinal Then f.PaymentBasisTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
                If CurrentState.VersionNoEquals1 Then f.PaymentBasisTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View

                ' Amount and date are locked only by a final return status and stay open for new
                ' and existing payments otherwise.
                If CurrentState.TaxReturnStatusID_IsFinal Then f.TaxAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.View

                If CurrentState.TaxReturnStatusID_IsFinal Then f.TaxDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.View

                ' The joint-type combo is locked by any one of four conditions: editing an
                ' existing record, the spouse flag, a final status, or VersionNo equal to 1.
                If CurrentState.Edit Then f.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
                If CurrentState.InclSpouse_IsNo Then f.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
                If CurrentState.TaxReturnStatusID_IsFinal Then f.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
                If CurrentState.VersionNoEquals1 Then f.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View

                ' A final return makes Save and Delete view-only as well, on top of the enabling
                ' done in Main_RefreshControlPermissions.
                If CurrentState.TaxReturnStatusID_IsFinal Then f.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.View
                If CurrentState.TaxReturnStatusID_IsFinal Then f.MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.View

                ' Applied only after all markers are set, so each control takes the combined
                ' result of every condition above.
                f.PaymentBasisTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                f.TaxAmtTextBox.ControlPermissions.ApplyPermissionType()
                f.TaxDateDatePicker.ControlPermissions.ApplyPermissionType()
                f.TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                f.MainSaveButton.ControlPermissions.ApplyPermissionType()
                f.MainDeleteButton.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_IRS\TaxPayment_IRS.Editor\BusinessLogic.vb", "RefreshState")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_IRS\TaxPayment_IRS.Editor\BusinessLogic.vb", "RefreshState")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region "Fixed Button Events"

        'Common Buttons
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            ' Stays True throughout this method, so the outcome below depends only on itemsSaved.
            Dim completeSuccess As Boolean = True
            Dim f As Fields = _cfg.Fields

            ' The same permission gate as Alt+S, so a direct click on a view-only or disabled Save
            ' does nothing.
            If f.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                ' Main_Save runs only when Main_PreSave returns True; otherwise nothing is saved
                ' and the screen stays as it is.
                If _cfg.DataBinder.Main_PreSave Then

                    Dim itemsSaved As Boolean = _cfg.DataBinder.Main_Save()
                    If itemsSaved And completeSuccess Then
                        ' After a successful save there are three outcomes: close-on-save returns
                        ' OK, reset-on-save reinitialises below, and otherwise the screen reloads
                        ' the current payment.
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        Else
                            If Not _cfg.IsResetOnSave Then
                                _cfg.IsInitialised = False
                                ' The current TaxPaymentID goes into the spawn parameters before
                                ' the refresh, so the reload is driven by the record now in the
                                ' fields.
                                _cfg.SpawnParameters.TaxPaymentID = f.TaxPaymentID
                                _cfg.Refresh()
                            End If
                        End If
                    End If

                    ' Reset-on-save reinitialises without updating the spawn parameters, unlike
                    ' the reload branch above.
                    If itemsSaved And completeSuccess AndAlso _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If

                End If
            End If
        End Sub

        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            Dim f As Fields = _cfg.Fields

            ' Sets Cancel and closes at once, with no dirty check and no confirmation, so unsaved
            ' edits are discarded.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End Sub

        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
            Dim f As Fields = _cfg.Fields

            ' Only an explicit Yes goes on to delete; any other answer leaves the record and the
            ' dialog untouched.
            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                ' OK is set only when Delete returns True, so a failed delete leaves the dialog
                ' result unchanged.
                If _cfg.DataBinder.Delete Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If
            End If
        End Sub

#End Region
    End Class
End Namespace
