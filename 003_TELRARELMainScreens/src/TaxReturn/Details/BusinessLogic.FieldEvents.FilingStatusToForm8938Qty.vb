' Reacts to edits in the filing section of the screen. Every handler marks the bound data as
' changed through _cfg.DataBinder.IsDirty and then calls Filing_RefreshControlPermissions. The
' combo-box handlers first empty one or more dependent fields and finish with RefreshState. The
' text-box handlers stop after the permission refresh. All handlers share one error path: a
' ScreenDataException goes to _cfg.SetAbortAndClose with its details, any other exception goes
' there alone, and the Finally block passes _cfg to MainForm.ScreenCriticalError whenever the
' abort flag is set.
Imports RalnoRo.WinForms
Imports TELRAREL.Common

Namespace TaxReturn.Details
Partial Public Class BusinessLogic

#Region "Members"

#End Region

#Region "IRS"

    ''' <summary>
    ''' Runs when the filing status selection changes. The spouse fields are emptied before IsDirty
    ''' and the refresh calls, so Filing_RefreshControlPermissions and RefreshState already see them
    ''' empty.
    ''' </summary>
    Public Sub FilingStatusIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Between them, the HasValue test and its negation below cover both outcomes, so
                ' the spouse foreign-tax status is emptied whether a filing status was picked or
                ' cleared.
                If Not .FilingStatusIDComboBox.SelectedValue.HasValue Then
                    .SpouseForeignTaxStatusIDComboBox.SelectedValue = Nothing
                End If

                If .FilingStatusIDComboBox.SelectedValue.HasValue Then
                    .SpouseForeignTaxStatusIDComboBox.SelectedValue = Nothing
                End If

                ' The same pair of tests empties the spouse residence status on every
                ' filing-status change, with or without a selected value.
                If Not .FilingStatusIDComboBox.SelectedValue.HasValue Then
                    .SpouseResidenceStatusIDComboBox.SelectedValue = Nothing
                End If

                If .FilingStatusIDComboBox.SelectedValue.HasValue Then
                    .SpouseResidenceStatusIDComboBox.SelectedValue = Nothing
                End If

            End With

            ' Marks the screen's data as changed, then recomputes permissions; RefreshState runs
            ' last, after both.
            _cfg.DataBinder.IsDirty = True
            Me.Filing_RefreshControlPermissions()
            RefreshState()

        Catch ex As Structures.ScreenDataException
            ' A ScreenDataException carries extra text, so its message, parameter text and
            ' user-facing message are all passed on to the abort call.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            ' Any other exception is passed on by itself, with no user-facing message.
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Finally runs whether or not a catch fired, so the critical-error screen is shown
            ' whenever the abort flag is set on _cfg at this point.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Any edit to the notes text only flags the data as dirty and refreshes permissions; unlike
    ''' the combo-box handlers, it does not call RefreshState.
    ''' </summary>
    Public Sub ForeignTaxNotesTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
            End With
            _cfg.DataBinder.IsDirty = True
            Me.Filing_RefreshControlPermissions()
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' A new foreign tax status empties no other field; it only flags the data as dirty and
    ''' refreshes permissions.
    ''' </summary>
    Public Sub ForeignTaxStatusIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
            End With
            _cfg.DataBinder.IsDirty = True
            Me.Filing_RefreshControlPermissions()
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Typing a quantity flags the data as dirty and refreshes permissions; it leaves the paired
    ''' yes/no answer untouched.
    ''' </summary>
    Public Sub Form3520QtyTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
            End With
            _cfg.DataBinder.IsDirty = True
            Me.Filing_RefreshControlPermissions()
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Changing the yes/no answer for this form also resets its quantity box.
    ''' </summary>
    Public Sub Form3520YNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' The test and its negation below both empty the quantity box, so whatever the new
                ' answer is, including none, a previously typed quantity is dropped.
                If Not .Form3520YNAnswerIDComboBox.SelectedValue.HasValue Then
                    .Form3520QtyTextBox.Value = Nothing
                End If
                If .Form3520YNAnswerIDComboBox.SelectedValue.HasValue Then
                    .Form3520QtyTextBox.Value = Nothing
                End If


                ' Runs after the quantity is emptied, so the permission refresh and RefreshState
                ' work from the emptied box.
                _cfg.DataBinder.IsDirty = True
                Me.Filing_RefreshControlPermissions()
                RefreshState()
            End With

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same text-change pattern as the other quantity boxes: flag the data as dirty, refresh
    ''' permissions, no RefreshState.
    ''' </summary>
    Public Sub Form5471QtyTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
            End With
            _cfg.DataBinder.IsDirty = True
            Me.Filing_RefreshControlPermissions()
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors the other yes/no handlers: the answer change empties the paired quantity box, then
    ''' the data is flagged as dirty and permissions and state are refreshed.
    ''' </summary>
    Public Sub Form5471YNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Both branches empty Form5471QtyTextBox, so the outcome does not depend on
                ' whether an answer is selected.
                If Not .Form5471YNAnswerIDComboBox.SelectedValue.HasValue Then
                    .Form5471QtyTextBox.Value = Nothing
                End If
                If .Form5471YNAnswerIDComboBox.SelectedValue.HasValue Then
                    .Form5471QtyTextBox.Value = Nothing
                End If


                _cfg.DataBinder.IsDirty = True
                Me.Filing_RefreshControlPermissions()
                RefreshState()
            End With

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Quantity edit for this form: flags the data as dirty and refreshes permissions only.
    ''' </summary>
    Public Sub Form8621QtyTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
            End With
            _cfg.DataBinder.IsDirty = True
            Me.Filing_RefreshControlPermissions()
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Answer change for this form; its quantity box is emptied before the refresh calls.
    ''' </summary>
    Public Sub Form8621YNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Selected or not, the answer leads to Form8621QtyTextBox being set to Nothing.
                If Not .Form8621YNAnswerIDComboBox.SelectedValue.HasValue Then
                    .Form8621QtyTextBox.Value = Nothing
                End If
                If .Form8621YNAnswerIDComboBox.SelectedValue.HasValue Then
                    .Form8621QtyTextBox.Value = Nothing
                End If


                _cfg.DataBinder.IsDirty = True
                Me.Filing_RefreshControlPermissions()
                RefreshState()
            End With

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Quantity edit handler following the shared pattern, without RefreshState.
    ''' </summary>
    Public Sub Form8858QtyTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
            End With
            _cfg.DataBinder.IsDirty = True
            Me.Filing_RefreshControlPermissions()
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Answer change for this form; empties Form8858QtyTextBox, then flags the data as dirty and
    ''' refreshes permissions and state in that order.
    ''' </summary>
    Public Sub Form8858YNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Both HasValue branches give the same result: an empty quantity box.
                If Not .Form8858YNAnswerIDComboBox.SelectedValue.HasValue Then
                    .Form8858QtyTextBox.Value = Nothing
                End If
                If .Form8858YNAnswerIDComboBox.SelectedValue.HasValue Then
                    .Form8858QtyTextBox.Value = Nothing
                End If


                _cfg.DataBinder.IsDirty = True
                Me.Filing_RefreshControlPermissions()
                RefreshState()
            End With

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Quantity edit handler following the shared pattern, without RefreshState.
    ''' </summary>
    Public Sub Form8865QtyTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
            End With
            _cfg.DataBinder.IsDirty = True
            Me.Filing_RefreshControlPermissions()
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Answer change for this form; empties Form8865QtyTextBox, then runs the same three follow-up
    ''' steps as the other answer handlers.
    ''' </summary>
    Public Sub Form8865YNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Either branch empties the quantity box, whether or not an answer is selected.
                If Not .Form8865YNAnswerIDComboBox.SelectedValue.HasValue Then
                    .Form8865QtyTextBox.Value = Nothing
                End If
                If .Form8865YNAnswerIDComboBox.SelectedValue.HasValue Then
                    .Form8865QtyTextBox.Value = Nothing
                End If


                _cfg.DataBinder.IsDirty = True
                Me.Filing_RefreshControlPermissions()
                RefreshState()
            End With

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Quantity edit for Form8938QtyTextBox; this handler has no paired answer handler, so nothing
    ''' else empties this box.
    ''' </summary>
    Public Sub Form8938QtyTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
            End With
            _cfg.DataBinder.IsDirty = True
            Me.Filing_RefreshControlPermissions()
        Catch ex As Structures.ScreenDataException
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
