' Handles the role list's keys, grid events and buttons through the shared Configuration. It reads
' controls from Fields, asks DataBinder to load or save, and calls Configuration.Refresh to redraw
' the tab. After each grid change the row's validity flag is recomputed, and Save, Cancel and the
' screen's modal state are reset from the grid's dirty and valid state. Saving checks Save's
' current permission, so the Alt+S shortcut and a click follow the same rule.
Namespace DBUserRole.List
    ''' <summary>
    ''' Handles key presses and the grid's delete button for the user rights role list. Any failure is turned into
    ''' abort-and-close on the shared configuration.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' The screen's Configuration, passed in once at construction; every handler reads fields
        ''' and helpers through it.
        ''' </summary>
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

                    ' Alt+S saves at once, but only when Save is enabled.
                    If (e.Alt And e.KeyCode = Keys.S) Then
                        If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            .Fields.GridSaveButton.Select()
                            ' Nothing is passed for sender and e because GridSaveButton_Click uses
                            ' neither; it repeats the permission check itself.
                            GridSaveButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If

                    If (e.Alt And e.KeyCode = Keys.C) Then

                        'run default action
                        Return
                    End If

                End With

            Catch dex As Common.Structures.ScreenDataException
                ' A ScreenDataException carries its parameter text and user message into the
                ' abort, while any other exception is recorded on its own.
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Finally runs on both paths and tests the shared flag, not just this call's
                ' outcome, so the critical-error screen appears whenever the abort state is set.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region "Event Handlers"

        ''' <summary>
        ''' The grid is set up once. Its data are fetched again on the first showing, while the grid
        ''' has unsaved edits, or when Grid_DATA reports its cache as not valid.
        ''' </summary>
        Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then

                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

            End If

        End Sub

        ''' <summary>
        ''' Dispatches on the clicked button's name. Both buttons ignore rows with no UserRoleID,
        ''' such as a new row that has not been saved.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                Select Case buttonName
                    Case GRID_VIEWDBUSERBUTTON
                        If row.Value(.Grid_Columns.UserRoleID) IsNot Nothing Then
                            ' The Users list opens with this role's id as its spawn parameter.
                            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(DBUser.List.Configuration), New DBUser.List.SpawnParameters With {.UserRoleID = CType(row.Value(Fields.Grid_Columns.UserRoleID), Integer?)})
                        End If
                    Case GRID_DELETEBUTTON
                        ' A role still held by users is refused by the procedure; its message is
                        ' shown and the list stays as it was.
                        If row.Value(.Grid_Columns.UserRoleID) IsNot Nothing AndAlso
                           RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(String.Format("Delete the role '{0}'?", row.Value(.Grid_Columns.UserRoleName))) = DialogResult.Yes Then
                            ' The delete runs at once, outside the Save/Cancel batch, and the
                            ' screen is refreshed whether it succeeds or not.
                            Dim result = RENNONOR.DataLayer.DBUserRole.Delete(CType(row.Value(Fields.Grid_Columns.UserRoleID), Integer?))
                            If Not result.Success Then
                                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
                            End If
                            _cfg.Refresh()
                        End If
                End Select

            End With

        End Sub

        Public Sub Grid_GridChanged(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            ' Validity is stored in the COLUMN_ISVALID column so that Grid_IsValid can scan the
            ' table instead of re-checking each row. A null row skips this step and only refreshes
            ' the permissions.
            If row IsNot Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
            Grid_RefreshControlPermissions()
        End Sub

        ''' <summary>
        ''' Save needs pending edits and a valid grid; Cancel needs only pending edits. Unsaved edits
        ''' make the screen modal.
        ''' </summary>
        Public Sub Grid_RefreshControlPermissions()
            With _cfg.Fields
                Dim isModal As Boolean = .Grid.IsDirty
                RalnoRo.WinForms.Base.App.MainForm.IsModal = isModal
                .GridSaveButton.ControlPermissions.ModalPermissionType = If(isModal AndAlso Grid_IsValid(), RalnoRo.WinForms.Security.PermissionType.Enabled, RalnoRo.WinForms.Security.PermissionType.Disabled)
                .GridCancelButton.ControlPermissions.ModalPermissionType = If(isModal, RalnoRo.WinForms.Security.PermissionType.Enabled, RalnoRo.WinForms.Security.PermissionType.Disabled)
                .Grid.ApplyPermissionType()
            End With
        End Sub

        Public Function Grid_IsValid() As Boolean
            With _cfg.Fields
                ' With no data table the grid counts as valid. An empty table also passes, because
                ' no row fails.
                If .Grid.Data Is Nothing Then Return True
                Return Not .Grid.Data.AsEnumerable.Any(Function(r) Not r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))
            End With
        End Function

        ''' <summary>
        ''' A role needs a name.
        ''' </summary>
        Public Function Grid_RowIsValid(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean
            If row Is Nothing Then Return False
            ' The name's validation value is the whole rule here, so no other column makes a row
            ' invalid.
            If row.ValidationValue(Fields.Grid_Columns.UserRoleName) Is Nothing Then Return False
            Return True
        End Function

        Public Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' The permission is checked again here, so a direct call cannot save while Save is
                ' disabled.
                If .GridSaveButton.ControlPermissions.CurrentPermissionType <> RalnoRo.WinForms.Security.PermissionType.Enabled Then Exit Sub
                Dim success As Boolean = _cfg.DataBinder.Grid_Save()
                ' After a failure only the grid is reloaded, so rows keep their error icons.
                If success Then
                    ' Grid_Save leaves the grid marked dirty, so Refresh reloads it with fresh
                    ' data and no error rows.
                    _cfg.Refresh()
                Else
                    ' Refresh_Grid merges the failed rows back and leaves the grid dirty and not
                    ' insertable, so Cancel stays enabled for fixing or discarding the edits.
                    _cfg.DataBinder.Refresh_Grid()
                    Grid_RefreshControlPermissions()
                    ' ErrorCount is counted by Grid_Save's loop; for example, two failed rows out
                    ' of five give "2 record(s)".
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount), False)
                End If
            End With
        End Sub

        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            ' Edits are discarded by refreshing. The dirty grid reloads, and Refresh_Grid has
            ' already cleared ErrorData, so no failed rows return.
            _cfg.Refresh()
        End Sub

#End Region

    End Class
End Namespace
