' Handles the selector dialog's user actions: searching, picking a tax return from the grid,
' clearing the choice and closing. Each handler reads and writes the shared Fields of the
' Configuration it was built with. After a search change it asks the DataBinder to reload the
' grid. It ends the dialog by setting DialogResult on the configuration's dialog form. Failures in
' the search and grid handlers are recorded through SetAbortAndClose and then reported once via
' MainForm.ScreenCriticalError in the Finally block.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Security

Namespace TaxReturn.Selector

    Public Class BusinessLogic
        Private ReadOnly _cfg As Selector.Configuration

        Public Sub New(config As Selector.Configuration)
            _cfg = config
        End Sub

#Region "Event Handlers"
        Public Sub SearchTextBox_Validated(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Only a changed search text drops the current tax return ID, so the reload
                    ' searches by text alone. The remembered text is then reset, so a repeated
                    ' trigger with the same text does no further work.
                    If .SearchTextBox.HasTextChanged Then
                        .TaxReturnID = Nothing
                        _cfg.DataBinder.Refresh_Grid()
                        .SearchTextBox.ResetPrevText()
                    End If
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            Try
                With _cfg.Fields
                    'Determine what button was clicked
                    If buttonName = "GRID_SELECTBUTTON" Then
                        ' Copies the chosen row's ID and name into Fields before setting OK, so
                        ' the caller can read the selection once the dialog closes.
                        .TaxReturnID = row.Value(Fields.Grid_Columns.TaxReturnID)
                        .TaxReturnFullName = row.Value(Fields.Grid_Columns.TaxReturnFullName)
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    End If
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub ClearButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Clearing still returns OK, which lets the caller tell an emptied selection apart
                ' from Cancel; the Cancel handler leaves Fields untouched.
                .TaxReturnID = Nothing
                .TaxReturnFullName = Nothing
                _cfg.DialogForm.DialogResult = DialogResult.OK
            End With
        End Sub

        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            _cfg.DialogForm.DialogResult = DialogResult.OK
        End Sub

        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End Sub
#End Region

        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, row As GridRow)
            With _cfg.Fields

                ' AndAlso binds tighter than OrElse. A double-click therefore selects when the
                ' select button is Enabled, or when it is Visible, not a data action and not
                ' modal.
                If (Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
                    Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.Visible AndAlso Not Fields.Grid_Columns.SelectButton.IsDataAction AndAlso Not Fields.Grid_Columns.SelectButton.ControlPermissions.IsModal) Then
                    Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
                End If
            End With
        End Sub

        Public Sub KeyDown(e As KeyEventArgs)
            With _cfg
                If e.KeyCode = Keys.F4 Then
                    .Fields.MainClearButton.Highlight()
                ElseIf e.KeyCode = Keys.F11 Then
                    .Fields.MainCancelButton.Highlight()
                End If
            End With
        End Sub

    End Class
End Namespace
