' Reacts to value changes on the pension, SIP, signature-authority, TSJ and UK cash ISA controls
' of the TaxFBAR editor, all reached through the shared _cfg.Fields controls. A handler whose
' answer governs follow-up questions first blanks those dependent controls. It then marks
' _cfg.DataBinder dirty, calls Main_RefreshControlPermissions, and, only in the handlers that
' blank dependents, calls RefreshState. Blanking can cascade: PensionTypeIDComboBox blanks
' PensionContributionTypeIDComboBox, and when that control's handler here is attached it blanks
' two more answers. Every handler sends failures into _cfg's abort-and-close state and passes it
' to MainForm.ScreenCriticalError.
Imports System.ComponentModel
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports RalnoRo.WinForms.Controls
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.WebClients
Imports Telerik.WinControls.UI

Namespace TaxFBAR.Editor
Partial Public Class BusinessLogic

    '******************************************************************************
    'Control Event logic...
    '******************************************************************************

    Public Sub PensionContributionTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        ' The Try wraps the whole handler so that an exception from a control or a refresh call
        ' never escapes into the control's event dispatch. It is turned into the screen's abort
        ' state instead.
        Try
            With _cfg.Fields

                ' The Is Nothing and IsNot Nothing tests together cover both outcomes. The SIP
                ' criteria answer is therefore blanked on every change of contribution type,
                ' including when the type itself is cleared, so no answer given under the previous
                ' type survives.
                If .PensionContributionTypeIDComboBox.SelectedValue Is Nothing Then .SIPCriteriaYNAnswerIDComboBox.SelectedValue = Nothing
                If .PensionContributionTypeIDComboBox.SelectedValue IsNot Nothing Then .SIPCriteriaYNAnswerIDComboBox.SelectedValue = Nothing
                If .PensionContributionTypeIDComboBox.SelectedValue Is Nothing Then .UKContractBasedGroupPensionYNAnswerIDComboBox.SelectedValue = Nothing
                If .PensionContributionTypeIDComboBox.SelectedValue IsNot Nothing Then .UKContractBasedGroupPensionYNAnswerIDComboBox.SelectedValue = Nothing

                ' The change is flagged on the shared binder before the refresh calls run, so
                ' anything those calls read from the binder already reflects this edit.
                _cfg.DataBinder.IsDirty = True
                ' UserInteractionType.None and Nothing are passed because this refresh comes from
                ' a field change, not from a user command, and no extra argument accompanies it.
                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None, Nothing)
                ' RefreshState follows the permission refresh, after the dependent answers have
                ' been blanked, so it works from the cleared values.
                Me.RefreshState()
            End With

        Catch ex As Common.Structures.ScreenDataException
            ' This catch must stay ahead of the general Exception catch, because VB takes the
            ' first matching Catch. It forwards the exception's message, parameter text and
            ' user-facing message, which the general branch cannot supply.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            ' Any other exception carries only the exception itself; the three text arguments are
            ' left as Nothing.
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            ' The check runs in Finally and reads a flag on the shared _cfg. The critical-error
            ' path therefore runs whenever that flag is set, including when it was raised before
            ' this handler started and this handler did not throw.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Changing the pension type invalidates every answer that depended on it. Four yes/no answers,
    ''' two balance amounts and the contribution type are all reset, whatever value the type now
    ''' holds.
    ''' </summary>
    Public Sub PensionTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If .PensionTypeIDComboBox.SelectedValue Is Nothing Then .ClosedThisYearYNAnswerIDComboBox.SelectedValue = Nothing
                If .PensionTypeIDComboBox.SelectedValue IsNot Nothing Then .ClosedThisYearYNAnswerIDComboBox.SelectedValue = Nothing
                If .PensionTypeIDComboBox.SelectedValue Is Nothing Then .EarntInterestIncomeYNAnswerIDComboBox.SelectedValue = Nothing
                If .PensionTypeIDComboBox.SelectedValue IsNot Nothing Then .EarntInterestIncomeYNAnswerIDComboBox.SelectedValue = Nothing
                ' Balance text boxes are reset through Value rather than SelectedValue, so both
                ' amounts start empty under the new pension type.
                If .PensionTypeIDComboBox.SelectedValue Is Nothing Then .HighestPeakBalanceTextBox.Value = Nothing
                If .PensionTypeIDComboBox.SelectedValue IsNot Nothing Then .HighestPeakBalanceTextBox.Value = Nothing
                If .PensionTypeIDComboBox.SelectedValue Is Nothing Then .OpenedThisYearYNAnswerIDComboBox.SelectedValue = Nothing
                If .PensionTypeIDComboBox.SelectedValue IsNot Nothing Then .OpenedThisYearYNAnswerIDComboBox.SelectedValue = Nothing

                ' Blanking the contribution type can reach further. If its SelectedValueChanged is
                ' handled by the method above, the SIP criteria and contract-based group pension
                ' answers are cleared as well.
                If .PensionTypeIDComboBox.SelectedValue Is Nothing Then .PensionContributionTypeIDComboBox.SelectedValue = Nothing
                If .PensionTypeIDComboBox.SelectedValue IsNot Nothing Then .PensionContributionTypeIDComboBox.SelectedValue = Nothing
                If .PensionTypeIDComboBox.SelectedValue Is Nothing Then .YearEndBalanceTextBox.Value = Nothing
                If .PensionTypeIDComboBox.SelectedValue IsNot Nothing Then .YearEndBalanceTextBox.Value = Nothing

                ' The dirty flag is set after all six resets, so the binder records one pending
                ' edit covering the type and its cleared dependents.
                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None, Nothing)
                Me.RefreshState()

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' The signature-authority text handlers only flag the edit and refresh permissions. They clear
    ''' nothing and skip RefreshState, so typing in these boxes never resets other answers. The With
    ''' block has no member access left beyond the binder calls.
    ''' </summary>
    Public Sub SignatureAuthorityFirstNameTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields


                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None, Nothing)

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as the first-name handler: it flags the edit and refreshes permissions, with no
    ''' dependent resets.
    ''' </summary>
    Public Sub SignatureAuthorityNameTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields


                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None, Nothing)

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' The reference text follows the same flag-and-refresh-only pattern; it blanks nothing and
    ''' skips RefreshState.
    ''' </summary>
    Public Sub SignatureAuthorityRefTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields


                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None, Nothing)

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Although this is a selection handler, changing the reference type resets no other control
    ''' and does not call RefreshState, unlike the pension and SIP selection handlers.
    ''' </summary>
    Public Sub SignatureAuthorityRefTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields


                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None, Nothing)

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' The relationship text is handled like the other signature-authority boxes: it flags the edit
    ''' and refreshes permissions only.
    ''' </summary>
    Public Sub SignatureAuthorityRelationshipTextTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields


                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None, Nothing)

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' AccountIncludesSharesYNAnswerIDComboBox is also blanked by the UK cash ISA handler below, so
    ''' a change to either answer discards the shares answer.
    ''' </summary>
    Public Sub SIPCriteriaYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If .SIPCriteriaYNAnswerIDComboBox.SelectedValue Is Nothing Then .AccountIncludesSharesYNAnswerIDComboBox.SelectedValue = Nothing
                If .SIPCriteriaYNAnswerIDComboBox.SelectedValue IsNot Nothing Then .AccountIncludesSharesYNAnswerIDComboBox.SelectedValue = Nothing

                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None, Nothing)
                Me.RefreshState()
            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Changing the SIP type blanks the SIP criteria answer. When that control's handler above is
    ''' attached, this in turn blanks the shares answer, a two-step cascade.
    ''' </summary>
    Public Sub SIPTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If .SIPTypeIDComboBox.SelectedValue Is Nothing Then .SIPCriteriaYNAnswerIDComboBox.SelectedValue = Nothing
                If .SIPTypeIDComboBox.SelectedValue IsNot Nothing Then .SIPCriteriaYNAnswerIDComboBox.SelectedValue = Nothing

                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None, Nothing)
                Me.RefreshState()
            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' The TSJ type affects no other field here. Only the dirty flag and the permission refresh
    ''' run, with no RefreshState call.
    ''' </summary>
    Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None, Nothing)

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Both the year-end cash answer and the shares answer depend on the cash ISA answer. Each is
    ''' blanked on any change, including clearing, before the state refresh runs.
    ''' </summary>
    Public Sub UKCashISAYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                If .UKCashISAYNAnswerIDComboBox.SelectedValue Is Nothing Then .AccountHoldsYearEndCashYNAnswerIDComboBox.SelectedValue = Nothing
                If .UKCashISAYNAnswerIDComboBox.SelectedValue IsNot Nothing Then .AccountHoldsYearEndCashYNAnswerIDComboBox.SelectedValue = Nothing
                If .UKCashISAYNAnswerIDComboBox.SelectedValue Is Nothing Then .AccountIncludesSharesYNAnswerIDComboBox.SelectedValue = Nothing
                If .UKCashISAYNAnswerIDComboBox.SelectedValue IsNot Nothing Then .AccountIncludesSharesYNAnswerIDComboBox.SelectedValue = Nothing

                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None, Nothing)
                Me.RefreshState()

            End With

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            ' As in every handler here, a set abort flag ends in ScreenCriticalError even if this
            ' handler finished without error.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

End Class
End Namespace
