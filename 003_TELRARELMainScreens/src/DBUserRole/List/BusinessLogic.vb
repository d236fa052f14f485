Namespace DBUserRole.List
    ''' <summary>
    ''' Handles key presses and the grid's delete button for the user rights role list. Any failure is turned into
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
                ' A critical error is reported only when a catch above flagged abort-and-close.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region "Event Handlers"

        Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            ' The grid reloads when the screen is not yet initialised, when the grid is dirty (set
            ' after pending error rows were merged), or when the cached data is not valid.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then

                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

            End If

        End Sub

        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                Select Case buttonName
                    Case GRID_DELETEBUTTON
                        ' A role still held by users is refused by the procedure; its message is
                        ' shown and the list stays as it was.
                        If row.Value(.Grid_Columns.UserRoleID) IsNot Nothing AndAlso
                           RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(String.Format("Delete the role '{0}'?", row.Value(.Grid_Columns.UserRoleName))) = DialogResult.Yes Then
                            Dim result = RENNONOR.DataLayer.DBUserRole.Delete(CType(row.Value(Fields.Grid_Columns.UserRoleID), Integer?))
                            If Not result.Success Then
                                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
                            End If
                            _cfg.Refresh()
                        End If
                End Select

            End With

        End Sub

#End Region

    End Class
End Namespace
