' Handles key presses and the Cancel button for an editor dialog held in the shared Configuration.
' Any exception from KeyDown is recorded on the Configuration, and the finally block then reports
' a critical error.
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Structures

Namespace DBCaptionKeyword.Editor
    Public Class BusinessLogic
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config

        End Sub

        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = 67 Then
                        If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            _cfg.Fields.MainCancelButton.Select()
                            _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                       End If
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch originalException As Exception
                _cfg.SetAbortAndClose(originalException)
            Finally
                ' The flag is checked whether or not this call threw, so a flag set earlier also
                ' triggers the report.
                If (_cfg.IsAbortAndClose) Then
                    TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' DialogResult is set before Close so the code that opened the dialog reads
                ' Cancel.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

    End Class


End Namespace
