' Handles the user actions and permission state of the FBAR list screen for a tax return. The Add
' button, the grid's Edit button and a grid double-click all open the TaxFBAR editor dialog. Add
' passes the tax return ID and Edit passes the row's TaxFBARID, and the whole screen is refreshed
' after the dialog closes. RefreshState and RefreshState_Grid both build a State through GetState
' and deny the Add and Edit buttons when either flag is set. Errors are passed to
' SetAbortAndClose, and the Finally blocks escalate to ScreenCriticalError. Configuration.Refresh
' calls RefreshGrids_MainTab before RefreshState.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Editors
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Validators
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main
Imports TELRAREL.Main.Helpers
Imports TELRAREL.Main.Screens.TaxFBAR.Editor
Imports Telerik.WinControls.UI


Namespace TaxReturn_FBAR.Editor
Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration
    Friend ReadOnly Property CurrentState As State

    Public Sub MAIN_ADDTAXFBARBUTTON_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Dim result = App.MainForm.OpenDialog(GetType(TaxFBAR.Editor.Configuration), New TaxFBAR.Editor.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID})
            ' Refresh runs when the dialog ended with anything but Cancel, and also after a Cancel
            ' that reported row-version validation, so the grid shows the child's changes.
            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
        End With
    End Sub

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' F11 only highlights Cancel, while Alt+C acts like a click on it.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg

                If e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    ' Alt+C acts only while Cancel is Editable, so the shortcut cannot get past a
                    ' denied Cancel button.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                        .Fields.MainCancelButton.Select()
                        ' The handler ignores sender and e, which is why Nothing is passed for
                        ' both.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' This also escalates an abort flagged earlier, not only one raised in this method.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
        With _cfg

            ' The grid is initialised lazily on the first refresh, so later refreshes skip this
            ' step.
            If _cfg.Fields.Grid.IsInitialised = False Then _cfg.Fields.Grid.Initialise()
            ' Permission state is recomputed on every refresh, even when the grid data below is
            ' not reloaded.
            _cfg.BusinessLogic.RefreshState_Grid()

            ' Data is reloaded only before the first full show, when the grid is dirty, or when
            ' its cached data is invalid. In all other cases the current rows are kept.
            If _cfg.IsInitialised = False OrElse _cfg.Fields.Grid.IsDirty OrElse Grid_DATA.IsValid() = False Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Editable
            End If

        End With

    End Sub
    Public Sub RefreshState_Grid()
        Try
            With _cfg.Fields
                Dim gridState As State = GetState()
                .Grid.ControlPermissions.ResetState()

                ' Resetting first means a denial from an earlier refresh is dropped once both
                ' flags clear. Both checks below set the same value, so their order does not
                ' matter.
                Fields.Grid_Columns.EditTaxFBARButton.ControlPermissions.ResetState()
                If gridState.IsNotValidNationality Then
                    Fields.Grid_Columns.EditTaxFBARButton.ControlPermissions.StatePermissionType = PermissionType.AccessDenied
                End If

                If gridState.TaxReturnStatusID_IsFinal Then
                    Fields.Grid_Columns.EditTaxFBARButton.ControlPermissions.StatePermissionType = PermissionType.AccessDenied
                End If

                Fields.Grid_Columns.EditTaxFBARButton.ControlPermissions.ApplyPermissionType()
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

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case "GRID_EDITTAXFBARBUTTON"
                    ' A row with no TaxFBARID does nothing, and the DirectCast needs the stored
                    ' value to be an Integer.
                    If row.Value(Fields.Grid_Columns.TaxFBARID) IsNot Nothing Then
                        Dim result = App.MainForm.OpenDialog(GetType(TaxFBAR.Editor.Configuration), New TaxFBAR.Editor.SpawnParameters With {.TaxFBARID = DirectCast(row.Value(Fields.Grid_Columns.TaxFBARID), Integer?)})
                        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
                    End If
            End Select

        End With
    End Sub

    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
        With _cfg.Fields
            ' A double-click acts as Edit only when the Edit button is Editable, or when it is
            ' Mandatory, not a data action and not modal. Any other permission type, such as
            ' AccessDenied, leaves the double-click inert.
            If Fields.Grid_Columns.EditTaxFBARButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable OrElse (Fields.Grid_Columns.EditTaxFBARButton.ControlPermissions.CurrentPermissionType = PermissionType.Mandatory AndAlso Fields.Grid_Columns.EditTaxFBARButton.IsDataAction = False AndAlso Fields.Grid_Columns.EditTaxFBARButton.ControlPermissions.IsModal = False) Then Grid_ButtonClick(sender, "GRID_EDITTAXFBARBUTTON", row)
        End With
    End Sub

    Protected Function GetState() As State
        Dim screenFields = _cfg.Fields

        ' The State is built from the two screen field values, each tested with ExactMatch against
        ' True.
        Return New State(GeneralHelpers.ExactMatch(screenFields.IsNotValidNationality, True),
                         GeneralHelpers.ExactMatch(screenFields.TaxReturnStatusID_IsFinal, True)
                         )
    End Function

    Public Sub RefreshState()
        Try
            With _cfg.Fields

                ' The result is kept in CurrentState for other code to read, while
                ' RefreshState_Grid uses only a local copy.
                _CurrentState = GetState()

                .Main_AddTaxFBARButton.ControlPermissions.ResetState()
                If CurrentState.IsNotValidNationality Then
                    .Main_AddTaxFBARButton.ControlPermissions.StatePermissionType = PermissionType.AccessDenied
                End If

                If CurrentState.TaxReturnStatusID_IsFinal Then
                    .Main_AddTaxFBARButton.ControlPermissions.StatePermissionType = PermissionType.AccessDenied
                End If


                .Main_AddTaxFBARButton.ControlPermissions.ApplyPermissionType()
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

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' DialogResult is set before Close, so the caller sees Cancel.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

End Class

End Namespace
