' Reacts to keys and grid actions on the role permission list through the Configuration it is
' given, which supplies the fields, the data binder and the abort state. RefreshGrids_GridTab
' reloads the grid through DataBinder only when a reload is needed. The edit button and a row
' double-click both open the editor dialog, and the list refreshes afterwards when the dialog
' reports a change or a row version check.
Namespace DBUserRoleSecurity.List
    ''' <summary>
    ''' Handles key presses and grid events for the role permission list. Any failure is turned into
    ''' abort-and-close on the shared configuration.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

        Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#Region "Methods"

        Public Sub KeyDown(e As KeyEventArgs)

            Try

                With _cfg

                    ' F11 and Alt+C return early so their default action runs. Any other key falls
                    ' through and nothing is done.
                    If e.KeyCode = Keys.F11 Then
                        'run default action
                        Return
                    End If

                    If (e.Alt And e.KeyCode = Keys.C) Then

                        'run default action
                        Return
                    End If

                End With

            Catch dex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The critical error is reported whenever the shared configuration is in abort
                ' state at this point, including an abort set before this handler ran.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region "Event Handlers"

        Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

            ' The grid is initialised on first use, before it is ever refreshed.
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            ' A reload happens while the screen is not yet initialised, when the grid is dirty, or
            ' when the cache is gone or expired. IsValid is only reached when the first two tests
            ' are false, and it clears a stale cache as it checks.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then

                _cfg.DataBinder.Refresh_Grid()
                ' After each reload the grid's dependency permission is set back to Enabled.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

            End If

        End Sub

        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                Select Case buttonName
                    ' The editor gets the key as a nullable Integer, which is Nothing for a pair
                    ' with no permission row, together with the row's DataRow.
                    Case GRID_EDITDBUSERROLESECURITYBUTTON
                        ' A role and security group pair with no row yet opens the editor for a new
                        ' permission on that pair.
                        If row.Value(.Grid_Columns.DBUserRoleSecurityID) IsNot Nothing OrElse row.DataRow IsNot Nothing Then
                            Dim returnValue As RalnoRo.WinForms.Layout.Screens.ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.DBUserRoleSecurity.Editor.Configuration), New Screens.DBUserRoleSecurity.Editor.SpawnParameters With {.DBUserRoleSecurityID = CType(row.Value(Fields.Grid_Columns.DBUserRoleSecurityID), Integer?), .DataRow = row.DataRow})
                            ' Any result other than Cancel refreshes the list. A cancelled dialog
                            ' still refreshes when HasRowVersionValidation is set.
                            If returnValue.Result <> DialogResult.Cancel OrElse returnValue.HasRowVersionValidation Then _cfg.Refresh()
                        End If
                End Select

            End With

        End Sub

        Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                ' AndAlso binds tighter than OrElse, so an Enabled button is enough on its own. A
                ' Visible button only counts when it is neither a data action nor modal.
                If .Grid_Columns.EditDBUserRoleSecurityButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse .Grid_Columns.EditDBUserRoleSecurityButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible AndAlso Not .Grid_Columns.EditDBUserRoleSecurityButton.IsDataAction AndAlso Not .Grid_Columns.EditDBUserRoleSecurityButton.ControlPermissions.IsModal Then
                    Grid_ButtonClick(sender, GRID_EDITDBUSERROLESECURITYBUTTON, row)
                End If

            End With

        End Sub

#End Region

    End Class
End Namespace
