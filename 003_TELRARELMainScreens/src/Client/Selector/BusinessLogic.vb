Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security

Namespace Client.Selector
    ''' <summary>
    ''' Search, select, clear and cancel of the client search dialog, as in the TDO submission selector.
    ''' </summary>
    Public Class BusinessLogic
        Private ReadOnly _cfg As Selector.Configuration

        Public Sub New(config As Selector.Configuration)
            _cfg = config
        End Sub

#Region "Event Handlers"
        ''' <summary>
        ''' HasTextChanged compares against the text saved by the last ResetPrevText, so leaving the
        ''' box unedited does nothing.
        ''' </summary>
        Public Sub SearchTextBox_Validated(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Only changed text clears the chosen client and searches again.
                    If .SearchTextBox.HasTextChanged Then
                        .ClientID = Nothing
                        _cfg.DataBinder.Refresh_Grid()
                        ' The reset comes after the refresh. If Refresh_Grid throws, the old text
                        ' is kept and the next validation retries the search.
                        .SearchTextBox.ResetPrevText()
                    End If
                End With
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Finally also runs on success, so a critical error is reported whenever the abort
                ' flag is set on leaving the handler.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            Try
                With _cfg.Fields
                    ' Any other button name falls through with no effect.
                    If buttonName = "GRID_SELECTBUTTON" Then
                        ' The caller reads both values once DialogResult closes the dialog.
                        .ClientID = row.Value(Fields.Grid_Columns.ClientID)
                        .ClientName = row.Value(Fields.Grid_Columns.ClientName)
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    End If
                End With
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' There is no Try block here, unlike the search and grid handlers, so an exception leaves
        ''' this handler unhandled.
        ''' </summary>
        Public Sub ClearButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Clearing returns OK, so the caller takes the empty client as the new choice.
                .ClientID = Nothing
                .ClientName = Nothing
                _cfg.DialogForm.DialogResult = DialogResult.OK
            End With
        End Sub

        ''' <summary>
        ''' Cancel leaves ClientID and ClientName unchanged.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End Sub
#End Region

        ''' <summary>
        ''' A double-click counts as a select only when the select button's permission is Enabled or
        ''' Visible. It then takes the same path as the button, so both set the same values and
        ''' result.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, row As GridRow)
            If Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
               Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
            End If
        End Sub

        ''' <summary>
        ''' F4 and F11 highlight the Clear and Cancel buttons; every other key passes without
        ''' effect.
        ''' </summary>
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
