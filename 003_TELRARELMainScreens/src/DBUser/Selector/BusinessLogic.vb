' Turns user actions on the user selector dialog into changes of the shared Fields state and the
' dialog result. Search edits reload the grid through the DataBinder. A select click or a
' permitted double-click copies the row's user ID and display name into Fields and ends with OK.
' Clear ends with OK and no user, and Cancel ends without touching Fields.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security

Namespace DBUser.Selector
Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#Region "Filter Controls"
    Public Sub SearchTextBox_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Reloads only when the text differs from the last accepted text or a filter
                ' changed, so pressing Enter twice with the same text runs no second query; the
                ' user ID is cleared so the search is no longer pinned to a preselected user.
                If (.SearchTextBox.HasTextChanged OrElse .HasFiltersChanged) Then
                    .DBUserID = New Integer?
                    _cfg.DataBinder.Refresh_Grid()
                    .SearchTextBox.ResetPrevText()
                End If
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region "Grid"
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        Try
            With _cfg.Fields
                ' Only the select button is handled; any other button name leaves Fields and the
                ' dialog result untouched.
                If (buttonName = "GRID_SELECTBUTTON") Then
                    .DBUserID = CType(row.Value(Fields.Grid_Columns.DBUserID), Integer?)
                    .DisplayName = CType(row.Value(Fields.Grid_Columns.DisplayName), String)
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

#Region "Main Screen Buttons"
    Public Sub ClearButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            .DBUserID = Nothing
            .DisplayName = Nothing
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

#Region " Control Events "
    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
        Dim f As Fields = _cfg.Fields
        ' A double-click counts as a select click when the select button is Enabled, or when it is
        ' Disabled but is neither a data action nor modal; e.g. Disabled with IsDataAction False
        ' and IsModal False still selects, while Disabled with IsModal True does nothing.
        If Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
                (Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.Disabled AndAlso
                 Not Fields.Grid_Columns.SelectButton.IsDataAction AndAlso
                 Not Fields.Grid_Columns.SelectButton.ControlPermissions.IsModal) Then
            Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
        End If
    End Sub

#End Region

#Region " Keys "
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        With _cfg
            If e.KeyCode = Keys.F4 Then
                _cfg.Fields.MainClearButton.Highlight()

            ElseIf e.KeyCode = Keys.F11 Then
                _cfg.Fields.MainCancelButton.Highlight()

            End If
        End With
    End Sub

#End Region
End Class
End Namespace
