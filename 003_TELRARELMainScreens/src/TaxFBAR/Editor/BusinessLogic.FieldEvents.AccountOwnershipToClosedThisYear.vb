' Event handlers in the FBAR editor's business logic respond to edits on the account screen. Each
' handler works inside the same guard: it marks `_cfg.DataBinder` dirty and calls
' `Main_RefreshControlPermissions`, and any exception is routed to `_cfg.SetAbortAndClose`. The
' `Finally` block then hands the screen to `MainForm.ScreenCriticalError` once the abort flag is
' set. Selection handlers also blank the fields that depend on the changed value and call
' `RefreshState`. The ownership-type handler does the most work: it reloads the account-type list,
' recomputes the joint and signature-authority flags, and then invokes those flags' own handlers
' directly.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxFBAR.Editor

    Partial Public Class BusinessLogic

        ''' <summary>
        ''' Handles a change of ownership type. When a type is selected, the account-type combo is
        ''' reloaded with the choices for that type and made editable; when there is none, it is
        ''' disabled. The handler then blanks every dependent answer and recomputes two flags from
        ''' the ownership-type record. Dirty marking, the permission refresh and the state refresh
        ''' come last, so they see the final field values.
        ''' </summary>
        Public Sub AccountOwnershipTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' The old account-type choice is cleared before the list is rebuilt, so a
                    ' value from the previous ownership type's list cannot remain selected.
                    .FBARAccountTypeIDComboBox.SelectedValue = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue IsNot Nothing Then

                        ' This sets only the dependency part of the control's permissions; the
                        ' other branch sets it to `Disable` when no ownership type is chosen.
                        .FBARAccountTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit

                        ' The lookup passes the selected ownership type as its only non-Nothing
                        ' argument, so the result is the account types for that ownership. It is
                        ' stored in `SCREENDATA` rather than a local.
                        SCREENDATA.FBARAccountTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.FBARAccountType.Get(Nothing, .AccountOwnershipTypeIDComboBox.SelectedValue, Nothing)

                        ' A failed lookup becomes a `ScreenDataException`, which the first `Catch`
                        ' turns into an abort with its parameter and user-error text.
                        If Not SCREENDATA.FBARAccountTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.FBARAccountTypeIDComboBox_CACHEITEM, False, False)

                        ' `IsSuppressEvents` is raised around `Initialize` so that filling the
                        ' combo's data source does not fire account-type change handlers while the
                        ' list is being rebuilt.
                        WFSV.IsSuppressEvents = True
                        .FBARAccountTypeIDComboBox.Initialize(SCREENDATA.FBARAccountTypeIDComboBox_CACHEITEM.Data, FBARAccountType.Fields.FBARACCOUNTTYPEID, FBARAccountType.Fields.FBARACCOUNTTYPENAME)
                        WFSV.IsSuppressEvents = False

                    Else

                        ' Without an ownership type there is no list to pick from, so the
                        ' account-type combo is disabled instead of being loaded.
                        .FBARAccountTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disable

                    End If

                    ' Each pair of opposite tests sets the same field to Nothing, so every field
                    ' in this run is blanked on any ownership change, whether the new selection is
                    ' empty or not. Example: switching from one type to another still empties both
                    ' balance boxes and every signature-authority box.
                    If .AccountOwnershipTypeIDComboBox.SelectedValue Is Nothing Then .AccountIncludesSharesYNAnswerIDComboBox.SelectedValue = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue IsNot Nothing Then .AccountIncludesSharesYNAnswerIDComboBox.SelectedValue = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue Is Nothing Then .ClosedThisYearYNAnswerIDComboBox.SelectedValue = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue IsNot Nothing Then .ClosedThisYearYNAnswerIDComboBox.SelectedValue = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue Is Nothing Then .EarntInterestIncomeYNAnswerIDComboBox.SelectedValue = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue IsNot Nothing Then .EarntInterestIncomeYNAnswerIDComboBox.SelectedValue = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue Is Nothing Then .FBARAccountTypeIDComboBox.SelectedValue = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue Is Nothing Then .HighestPeakBalanceTextBox.Value = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue IsNot Nothing Then .HighestPeakBalanceTextBox.Value = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue Is Nothing Then .JointAccountHolderRelationshipTextTextBox.Value = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue IsNot Nothing Then .JointAccountHolderRelationshipTextTextBox.Value = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue Is Nothing Then .JointAccountHolderTextTextBox.Value = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue IsNot Nothing Then .JointAccountHolderTextTextBox.Value = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue Is Nothing Then .OpenedThisYearYNAnswerIDComboBox.SelectedValue = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue IsNot Nothing Then .OpenedThisYearYNAnswerIDComboBox.SelectedValue = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue Is Nothing Then .SignatureAuthorityFirstNameTextBox.Value = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue IsNot Nothing Then .SignatureAuthorityFirstNameTextBox.Value = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue Is Nothing Then .SignatureAuthorityNameTextBox.Value = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue IsNot Nothing Then .SignatureAuthorityNameTextBox.Value = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue Is Nothing Then .SignatureAuthorityRefTextBox.Value = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue IsNot Nothing Then .SignatureAuthorityRefTextBox.Value = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue Is Nothing Then .SignatureAuthorityRefTypeIDComboBox.SelectedValue = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue IsNot Nothing Then .SignatureAuthorityRefTypeIDComboBox.SelectedValue = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue Is Nothing Then .SignatureAuthorityRelationshipTextTextBox.Value = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue IsNot Nothing Then .SignatureAuthorityRelationshipTextTextBox.Value = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue Is Nothing Then .YearEndBalanceTextBox.Value = Nothing

                    If .AccountOwnershipTypeIDComboBox.SelectedValue IsNot Nothing Then .YearEndBalanceTextBox.Value = Nothing

                    ' The joint-account flag is read as a Boolean from the selected ownership
                    ' type's record. With no selection it falls back to False, so later steps
                    ' never see a flag left over from the previous type.
                    If .AccountOwnershipTypeIDComboBox.SelectedValue IsNot Nothing Then .IsJointAccountWithOthers = RENNONOR.DataLayer.AccountOwnershipType.Get(.AccountOwnershipTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(AccountOwnershipType.Fields.IsJointAccountWithOthers) Else .IsJointAccountWithOthers = False

                    ' The flag's change handler is called directly, with this event's sender and
                    ' arguments, so its dependent fields update right after the flag is assigned.
                    IsJointAccountWithOthers_TextChanged(sender, e)

                    ' This follows the same lookup-or-False rule as the joint flag, reading the
                    ' signature-authority column instead.
                    If .AccountOwnershipTypeIDComboBox.SelectedValue IsNot Nothing Then .IsSignatureAuthority = RENNONOR.DataLayer.AccountOwnershipType.Get(.AccountOwnershipTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(AccountOwnershipType.Fields.IsSignatureAuthority) Else .IsSignatureAuthority = False

                    IsSignatureAuthority_TextChanged(sender, e)

                    ' The record is marked dirty only after every dependent field has been reset
                    ' and both flag handlers have run.
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions()

                    RefreshState()
                End With

            Catch SDEX As ScreenDataException

                ' The exception's message, parameter text and user message are passed through, so
                ' the abort carries the screen-data details.
                _cfg.SetAbortAndClose(SDEX, SDEX.Message, SDEX.ParameterText, SDEX.UserErrorMessage)

            Catch EX As Exception

                ' Any other failure is recorded with only the exception object.
                _cfg.SetAbortAndClose(EX)

            Finally

                ' The flag is tested in `Finally`, so the critical-error screen opens whether this
                ' handler's `Catch` set it or it was already set. On success with no abort it does
                ' nothing.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Free-text and date fields share this minimal shape: they mark the record dirty and
        ''' refresh permissions, but clear nothing and call no `RefreshState`.
        ''' </summary>
        Public Sub AccountRefTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions()

                End With

            Catch SDEX As ScreenDataException

                _cfg.SetAbortAndClose(SDEX, SDEX.Message, SDEX.ParameterText, SDEX.UserErrorMessage)

            Catch EX As Exception

                _cfg.SetAbortAndClose(EX)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub BankNameTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions()

                End With

            Catch SDEX As ScreenDataException

                _cfg.SetAbortAndClose(SDEX, SDEX.Message, SDEX.ParameterText, SDEX.UserErrorMessage)

            Catch EX As Exception

                _cfg.SetAbortAndClose(EX)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Changing this answer clears no other field; it only marks the record dirty and refreshes
        ''' permissions.
        ''' </summary>
        Public Sub CanadianRESPThresholdYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions()

                End With

            Catch SDEX As ScreenDataException

                _cfg.SetAbortAndClose(SDEX, SDEX.Message, SDEX.ParameterText, SDEX.UserErrorMessage)

            Catch EX As Exception

                _cfg.SetAbortAndClose(EX)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Changing the TFSA type invalidates the year-end cash answer, then refreshes state like
        ''' the other selection handlers.
        ''' </summary>
        Public Sub CanadianTFSATypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' Both branches set the cash answer to Nothing, so it is emptied on every TFSA
                    ' type change, including a change to no type.
                    If .CanadianTFSATypeIDComboBox.SelectedValue Is Nothing Then .AccountHoldsYearEndCashYNAnswerIDComboBox.SelectedValue = Nothing

                    If .CanadianTFSATypeIDComboBox.SelectedValue IsNot Nothing Then .AccountHoldsYearEndCashYNAnswerIDComboBox.SelectedValue = Nothing

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions()

                    RefreshState()
                End With

            Catch SDEX As ScreenDataException

                _cfg.SetAbortAndClose(SDEX, SDEX.Message, SDEX.ParameterText, SDEX.UserErrorMessage)

            Catch EX As Exception

                _cfg.SetAbortAndClose(EX)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub CloseDateDatePicker_ValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions()

                End With

            Catch SDEX As ScreenDataException

                _cfg.SetAbortAndClose(SDEX, SDEX.Message, SDEX.ParameterText, SDEX.UserErrorMessage)

            Catch EX As Exception

                _cfg.SetAbortAndClose(EX)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub ClosedThisYearYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' `Not x IsNot Nothing` means x is Nothing. Together with the next line, the
                    ' close date is therefore blanked on any change to the closed-this-year
                    ' answer.
                    If Not .ClosedThisYearYNAnswerIDComboBox.SelectedValue IsNot Nothing Then .CloseDateDatePicker.Value = Nothing

                    If .ClosedThisYearYNAnswerIDComboBox.SelectedValue IsNot Nothing Then .CloseDateDatePicker.Value = Nothing

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions()

                    ' `RefreshState` runs after the close date has been blanked, so it sees the
                    ' emptied date.
                    RefreshState()
                End With

            Catch SDEX As ScreenDataException

                _cfg.SetAbortAndClose(SDEX, SDEX.Message, SDEX.ParameterText, SDEX.UserErrorMessage)

            Catch EX As Exception

                _cfg.SetAbortAndClose(EX)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

    End Class

End Namespace
