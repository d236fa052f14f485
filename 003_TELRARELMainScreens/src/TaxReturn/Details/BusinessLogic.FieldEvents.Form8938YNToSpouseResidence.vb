' Event handlers for one details screen react to edits in its combo boxes, check boxes and text
' boxes by marking the screen's data binder dirty and recomputing which controls are enabled, with
' no user interaction type and no argument. Three yes/no answer combos also clear their paired
' quantity box before that refresh and then call RefreshState afterwards. Every handler shares the
' same error path: exceptions are recorded through _cfg.SetAbortAndClose, and a Finally block
' sends the screen to MainForm.ScreenCriticalError whenever _cfg.IsAbortAndClose is set. All state
' is reached through the shared _cfg object, so the handlers depend on it being configured before
' any event fires.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common
Imports TELRAREL.Common.enums
Imports TELRAREL.Common.Structures

Namespace TaxReturn.Details
Partial Public Class BusinessLogic

#Region " Control Change Events "

    ''' <summary>
    ''' Handles a change of the Form 8938 yes/no answer by resetting the Form 8938 quantity, marking
    ''' the data dirty and refreshing permissions and screen state, in that order.
    ''' </summary>
    Public Sub Form8938YNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' SelectedValue is nullable; together with the next check, the quantity box is
                ' cleared on every change, whether the answer now has a value or was emptied.
                If Not .Form8938YNAnswerIDComboBox.SelectedValue.HasValue Then
                    .Form8938QtyTextBox.Value = Nothing
                End If
                If .Form8938YNAnswerIDComboBox.SelectedValue.HasValue Then
                    .Form8938QtyTextBox.Value = Nothing
                End If
                ' Set before the permission refresh so any logic that reads the dirty flag during
                ' that refresh sees the unsaved edit.
                _cfg.DataBinder.IsDirty = True
                ' Runs after the quantity was cleared, so the permission rules are evaluated
                ' against the emptied quantity rather than its old value.
                Filing_RefreshControlPermissions(UserInteractionType.None, Nothing)
                ' Called last, after values and permissions are settled; only the three yes/no
                ' handlers make this call.
                RefreshState()
            End With
        Catch ex As ScreenDataException
            ' ScreenDataException carries extra context, so its message, parameter text and
            ' user-facing message are all passed on to the abort record.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            ' Any other exception is recorded with only the exception itself.
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Finally also runs when no exception was thrown, so an abort flag set by any earlier
            ' step still triggers the critical error path.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Handles a change of the foreign tax credit payment type; it only marks the data dirty and
    ''' refreshes permissions, leaving other fields untouched.
    ''' </summary>
    Public Sub FTCPaymentTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' The With block adds nothing here; the body only uses _cfg directly.
                _cfg.DataBinder.IsDirty = True
                Filing_RefreshControlPermissions(UserInteractionType.None, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on each toggle of the streamline check box, in either direction, with the same
    ''' dirty-and-refresh sequence.
    ''' </summary>
    Public Sub IsStreamlineProcessCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Filing_RefreshControlPermissions(UserInteractionType.None, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Treats every toggle of the treaty resourcing check box as an edit, without inspecting the
    ''' new state.
    ''' </summary>
    Public Sub IsTreatyResourcingCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Filing_RefreshControlPermissions(UserInteractionType.None, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Fires on every text change, so permissions are recomputed once per keystroke in the notes
    ''' box.
    ''' </summary>
    Public Sub OtherParticularsNotesTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Filing_RefreshControlPermissions(UserInteractionType.None, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' The new project type is not read here; only the dirty flag and permission refresh react to
    ''' it.
    ''' </summary>
    Public Sub ProjectTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Filing_RefreshControlPermissions(UserInteractionType.None, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Typing in the rental quantity box re-runs the same sequence; programmatic clears by the
    ''' rental yes/no handler also raise this event if the control reports them.
    ''' </summary>
    Public Sub RentalPropertyQtyTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Filing_RefreshControlPermissions(UserInteractionType.None, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the Form 8938 handler, pairing the rental property yes/no answer with the
    ''' rental property quantity.
    ''' </summary>
    Public Sub RentalPropertyYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' As with the Form 8938 pair, both nullable checks clear the rental quantity, so
                ' any change of the answer resets it.
                If Not .RentalPropertyYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .RentalPropertyQtyTextBox.Value = Nothing
                End If
                If .RentalPropertyYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .RentalPropertyQtyTextBox.Value = Nothing
                End If
                _cfg.DataBinder.IsDirty = True
                Filing_RefreshControlPermissions(UserInteractionType.None, Nothing)
                ' Screen state is refreshed only after the permission refresh has finished.
                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Each change to the residence notes text marks the data dirty and refreshes permissions.
    ''' </summary>
    Public Sub ResidenceNotesTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Filing_RefreshControlPermissions(UserInteractionType.None, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Selecting a residence status, or clearing it, is treated as an edit without checking the
    ''' chosen value.
    ''' </summary>
    Public Sub ResidenceStatusIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Filing_RefreshControlPermissions(UserInteractionType.None, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Edits to the self-employment quantity follow the plain dirty-and-refresh pattern, with no
    ''' RefreshState call.
    ''' </summary>
    Public Sub SelfEmploymentQtyTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Filing_RefreshControlPermissions(UserInteractionType.None, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Third yes/no pair, linking the self-employment answer to the self-employment quantity box.
    ''' </summary>
    Public Sub SelfEmploymentYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Both branches empty the self-employment quantity, so it starts blank after every
                ' answer change.
                If Not .SelfEmploymentYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .SelfEmploymentQtyTextBox.Value = Nothing
                End If
                If .SelfEmploymentYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .SelfEmploymentQtyTextBox.Value = Nothing
                End If
                _cfg.DataBinder.IsDirty = True
                Filing_RefreshControlPermissions(UserInteractionType.None, Nothing)
                ' Runs after the quantity reset and permission refresh, as in the other yes/no
                ' handlers.
                RefreshState()
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' A change of the spouse's foreign tax status only flags the data dirty and recomputes
    ''' permissions.
    ''' </summary>
    Public Sub SpouseForeignTaxStatusIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Filing_RefreshControlPermissions(UserInteractionType.None, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Last handler; a change of the spouse's residence status follows the same dirty-and-refresh
    ''' sequence and shared error path.
    ''' </summary>
    Public Sub SpouseResidenceStatusIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Filing_RefreshControlPermissions(UserInteractionType.None, Nothing)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

End Class
End Namespace
