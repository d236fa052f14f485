' Handles the user actions and permission updates for the dialog that lists a tax return's non-US
' employment stock option entries. The add and edit actions open the
' TaxEmploymentStockOption_NonUS editor as a dialog and ask the configuration to refresh the whole
' screen, unless that dialog comes back cancelled without a row-version check. Permissions come
' from a State snapshot that GetState builds from field values: RefreshState uses it to gate the
' add button, and RefreshState_Grid uses it to hide the grid. Errors are routed through the
' configuration's abort-and-close flag, and a critical-error screen is shown when that flag is
' set.
Imports TELRAREL.Common
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Entities
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace TaxReturn_NonUSEmploymentStockOption.Editor
    Public Class BusinessLogic

#Region " Standard Methods "

        ''' <summary>
        ''' Shared configuration that owns the fields, data binder and dialog form; every handler
        ''' here reads and changes screen state through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Opens the child editor in add mode, seeded only with the current tax return ID. The
        ''' screen refreshes when the dialog returns anything other than Cancel, or when it reports
        ''' a row-version validation even on Cancel.
        ''' </summary>
        Public Sub MAIN_ADDTAXEMPLOYMENTSTOCKOPTION_NONUSBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim sr As ScreenResult = App.MainForm.OpenDialog(GetType(TaxEmploymentStockOption_NonUS.Editor.Configuration), New TaxEmploymentStockOption_NonUS.Editor.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID})
                If sr.Result <> DialogResult.Cancel OrElse sr.HasRowVersionValidation Then
                    _cfg.Refresh()
                End If
            End With
        End Sub

        ''' <summary>
        ''' F11 only highlights the cancel button. Alt+C selects that button and runs the cancel
        ''' handler, but only when the user has full control of it; with lesser permission the
        ''' method returns without effect.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                        Exit Sub ' ===============================================================================>
                    End If

                    If e.Alt = True Then
                        If e.KeyCode = Keys.C Then
                            If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.FullControl Then
                                _cfg.Fields.MainCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                            Exit Sub ' ===============================================================================>

                        End If
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' Runs whether or not an exception was caught, so any abort flag that is set
                ' surfaces as a critical error.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Initialises the grid on first use and applies its state permissions. It then reloads
        ''' rows only when the screen is not yet initialised, the grid is dirty or its cached data
        ''' is invalid. After a reload, the grid's dependency permission is set to full control.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            _cfg.BusinessLogic.RefreshState_Grid()

            ' On first show IsInitialised is still False, because ShowScreen sets it only after
            ' Refresh, so the grid rows are loaded at least once.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.FullControl
            End If

        End Sub

        ''' <summary>
        ''' Clears the grid's state permission, then sets it to NoAccess when the return is flagged
        ''' as having no non-US stock options. It does not call ApplyPermissionType itself.
        ''' </summary>
        Public Sub RefreshState_Grid()
            Try
                With _cfg.Fields
                    Dim cs As State = GetState()
                    .Grid.ControlPermissions.ResetState()
                    If cs.HasNoTaxEmploymentStockOption_NonUS Then
                        .Grid.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    End If
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Only the edit button name is handled, and any other button name is ignored. A row whose
        ''' ID cell is Nothing opens no dialog.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_EDITTAXEMPLOYMENTSTOCKOPTION_NONUSBUTTON"
                        If row.Value(Fields.Grid_Columns.TaxEmploymentStockOptionID) IsNot Nothing Then
                            Dim sr As ScreenResult = App.MainForm.OpenDialog(GetType(TaxEmploymentStockOption_NonUS.Editor.Configuration), New TaxEmploymentStockOption_NonUS.Editor.SpawnParameters With {.TaxEmploymentStockOptionID = row.Value(Fields.Grid_Columns.TaxEmploymentStockOptionID)})
                            If sr.Result <> DialogResult.Cancel OrElse sr.HasRowVersionValidation Then
                                _cfg.Refresh()
                            End If
                        End If

                End Select
            End With
        End Sub

        ''' <summary>
        ''' AndAlso binds tighter than OrElse, so the edit runs in two cases: the edit button has
        ''' full control, or it has writer permission and is neither a data action nor modal. A
        ''' double click then reuses the edit-button path by passing that button's name.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                If Fields.Grid_Columns.EditTaxEmploymentStockOption_NonUSButton.ControlPermissions.CurrentPermissionType = PermissionType.FullControl OrElse
                   Fields.Grid_Columns.EditTaxEmploymentStockOption_NonUSButton.ControlPermissions.CurrentPermissionType = PermissionType.Writer AndAlso
                   Fields.Grid_Columns.EditTaxEmploymentStockOption_NonUSButton.IsDataAction = False AndAlso
                   Fields.Grid_Columns.EditTaxEmploymentStockOption_NonUSButton.ControlPermissions.IsModal = False Then
                    Grid_ButtonClick(sender, "GRID_EDITTAXEMPLOYMENTSTOCKOPTION_NONUSBUTTON", row)
                End If
            End With
        End Sub

#End Region

#Region " Screen-specific Methods "

        ''' <summary>
        ''' Each flag comes from comparing one field with a fixed nullable value through
        ''' GeneralHelpers.ExactMatch; for example, VersionNoEquals1 comes from comparing VersionNo
        ''' with 1.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(HasNoTaxEmploymentStockOption_NonUS:=GeneralHelpers.ExactMatch(.HasTaxEmploymentStockOption_NonUS, New Boolean?(False)),
                                 IsNotValidNationality:=GeneralHelpers.ExactMatch(.IsNotValidNationality, New Boolean?(True)),
                                 TaxReturnStatusID_IsFinal:=GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, New Boolean?(True)),
                                 VersionNoEquals1:=GeneralHelpers.ExactMatch(.VersionNo, New Integer?(1))
                                )
            End With
        End Function

        ''' <summary>
        ''' Its backing field _CurrentState is written only by RefreshState, so before the first
        ''' call every flag holds the structure default of False.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State

        ''' <summary>
        ''' Resets the add button's state permission, and any one of the three conditions then sets
        ''' it to NoAccess. A final return with VersionNo 1 ends up NoAccess exactly as one meeting
        ''' a single condition would. ApplyPermissionType comes last so that the control shows the
        ''' computed result.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    .Main_AddTaxEmploymentStockOption_NonUSButton.ControlPermissions.ResetState()
                    If _currentState.IsNotValidNationality Then
                        .Main_AddTaxEmploymentStockOption_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .Main_AddTaxEmploymentStockOption_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    End If
                    If _currentState.VersionNoEquals1 Then
                        .Main_AddTaxEmploymentStockOption_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.NoAccess
                    End If

                    .Main_AddTaxEmploymentStockOption_NonUSButton.ControlPermissions.ApplyPermissionType()
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Setting DialogResult before Close makes the closing dialog report Cancel to whoever
        ''' opened it.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

#End Region

    End Class
End Namespace
