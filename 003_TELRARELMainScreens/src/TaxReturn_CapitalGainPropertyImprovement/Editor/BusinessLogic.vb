' Drives a dialog that lists the improvements recorded against a capital gain property chosen in a
' filter combo box. The add button, the grid edit button and a grid double-click all open the
' improvement editor dialog, and the list is refreshed afterwards when something changed. Changing
' the filter discards the cached grid data and reloads the grid. Each permission refresh first
' resets the control, then applies denials from a State snapshot read from the fields. Every
' method works through the shared Configuration; errors set its abort flag, and the Finally blocks
' then report a critical screen error.
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Enums
Imports RalnoRo.WinForms.Layout.Screens
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Controls.Grids

Namespace TaxReturn_CapitalGainPropertyImprovement.Editor
    Public Class BusinessLogic
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Holds the snapshot stored by RefreshState. Until RefreshState has run, it is the default
        ''' State with all three flags False.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Passes both the property selected in the filter and the current tax return to the
        ''' editor, so a new improvement is created under that property.
        ''' </summary>
        Public Sub MAIN_ADDTAXCAPITALGAINPROPERTYIMPROVEMENTBUTTON_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields
                Dim props As New TaxCapitalGainPropertyImprovement.Editor.SpawnParameters() With {.TaxCapitalGainPropertyID = _cfg.Fields.Main_TaxCapitalGainPropertyIDFilterComboBox.SelectedValue, .TaxReturnID = _cfg.Fields.TaxReturnID}
                Dim result As ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(TaxCapitalGainPropertyImprovement.Editor.Configuration), props)
                ' A cancelled dialog still triggers a refresh when row version validation was
                ' flagged, so the list is reloaded after a concurrent change was detected.
                If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                    ' some details changed
                    _cfg.Refresh()
                End If
            End With
        End Sub

        ''' <summary>
        ''' F11 only highlights the cancel button. Alt+C closes the dialog, but only while the
        ''' cancel button has Full permission; otherwise the key is ignored.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

            Try
                With _cfg
                    If e.KeyCode = Keys.F11 Then
                        .Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                    End If

                End With
            Catch expScreenDataException As ScreenDataException
                _cfg.SetAbortAndClose(expScreenDataException, expScreenDataException.Message, expScreenDataException.ParameterText, expScreenDataException.UserErrorMessage)
            Catch exception As System.Exception
                _cfg.SetAbortAndClose(exception)
            Finally
                ' Runs on every path, so an abort flag set here or by any earlier call ends in the
                ' critical error report.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Skipped while tab filters are being refreshed or a filter event is still counted. This
        ''' keeps events raised by filter changes from reloading the grid part-way through. Invalid
        ''' filters clear the grid and deny it, rather than loading rows for a partial selection.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

            If Not _cfg.IsScreenTabFilterRefreshInProgress AndAlso
                    _cfg.TabFilterEventTally.HasEvents = False Then
                If _cfg.DataBinder.MainTabFilters_IsValid Then

                    If _cfg.Fields.Grid.IsInitialised = False Then
                        _cfg.Fields.Grid.Initialise()
                    End If

                    ' Permissions are reapplied on every pass, even when the cached rows are kept
                    ' below.
                    _cfg.BusinessLogic.RefreshState_Grid()

                    ' Data is reloaded only before the screen is first initialised, when the grid
                    ' is dirty, or when the cached grid data is no longer valid. After a reload,
                    ' the grid's dependency permission is restored to Full, undoing any earlier
                    ' Denied from invalid filters.
                    If Not _cfg.IsInitialised OrElse
                            _cfg.Fields.Grid.IsDirty OrElse
                            Not Grid_DATA.IsValid Then

                        _cfg.DataBinder.Refresh_Grid()
                        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

                    End If
                Else
                    _cfg.Fields.Grid.Clear()
                    _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Denied
                End If
            End If

        End Sub

        ''' <summary>
        ''' Each control's permission state is reset first, so a denial from an earlier call does
        ''' not persist once its flag clears. The nationality check and the final-status check both
        ''' set the same Denied value, so their order does not matter. For example, a valid
        ''' nationality on a final return still denies the edit button.
        ''' </summary>
        Public Sub RefreshState_Grid()
            Try
                With _cfg.Fields

                    Dim lstate As State = GetState()

                    .Grid.ControlPermissions.ResetState()
                    .Grid_Columns.EditTaxCapitalGainPropertyImprovementButton.ControlPermissions.ResetState()

                    If lstate.HasNoTaxCapitalGainPropertyImprovement Then

                        .Grid.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Denied

                    End If

                    If lstate.IsNotValidNationality Then

                        .Grid_Columns.EditTaxCapitalGainPropertyImprovementButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Denied

                    End If

                    If lstate.TaxReturnStatusID_IsFinal Then

                        .Grid_Columns.EditTaxCapitalGainPropertyImprovementButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Denied

                    End If

                    .Grid_Columns.EditTaxCapitalGainPropertyImprovementButton.ControlPermissions.ApplyPermissionType()

                End With
            Catch expScreenDataException As ScreenDataException
                _cfg.SetAbortAndClose(expScreenDataException, expScreenDataException.Message, expScreenDataException.ParameterText, expScreenDataException.UserErrorMessage)
            Catch exception As System.Exception
                _cfg.SetAbortAndClose(exception)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Dispatches by button name; any name other than the edit button's is ignored. Rows whose
        ''' improvement ID is Nothing open no dialog.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_EDITTAXCAPITALGAINPROPERTYIMPROVEMENTBUTTON"

                        If row.Value(Me._cfg.Fields.Grid_Columns.TaxCapitalGainPropertyImprovementID) IsNot Nothing Then
                            Dim props As New TaxCapitalGainPropertyImprovement.Editor.SpawnParameters() With {.TaxCapitalGainPropertyImprovementID = DirectCast(row.Value(Me._cfg.Fields.Grid_Columns.TaxCapitalGainPropertyImprovementID), Integer?)}
                            Dim result As ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(TaxCapitalGainPropertyImprovement.Editor.Configuration), props)
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                                ' some details changed
                                _cfg.Refresh()
                            End If
                        End If


                End Select
            End With

        End Sub

        ''' <summary>
        ''' A double-click acts as the edit button only when that button has Full permission, or
        ''' Read permission when it is neither a data action nor modal. In every other case the
        ''' double-click does nothing.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)

            With _cfg.Fields
                If .Grid_Columns.EditTaxCapitalGainPropertyImprovementButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full OrElse
                  (.Grid_Columns.EditTaxCapitalGainPropertyImprovementButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read _
                      AndAlso Not .Grid_Columns.EditTaxCapitalGainPropertyImprovementButton.IsDataAction AndAlso Not .Grid_Columns.EditTaxCapitalGainPropertyImprovementButton.ControlPermissions.IsModal) Then

                    Me.Grid_ButtonClick(sender, "GRID_EDITTAXCAPITALGAINPROPERTYIMPROVEMENTBUTTON", row)

                End If
            End With

        End Sub

        ''' <summary>
        ''' The tally is raised while the cache is cleared, so any handler triggered by that change
        ''' sees pending events and skips its refresh. After the decrement, the grid is refreshed
        ''' exactly once, explicitly.
        ''' </summary>
        Public Sub Main_TaxCapitalGainPropertyIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg.Fields
                    _cfg.TabFilterEventTally.Increment()
                    Grid_DATA.CacheItem = Nothing
                    _cfg.TabFilterEventTally.Decrement()
                    _cfg.BusinessLogic.RefreshGrids_MainTab(sender, e)
                End With
            Catch expScreenDataException As ScreenDataException
                _cfg.SetAbortAndClose(expScreenDataException, expScreenDataException.Message, expScreenDataException.ParameterText, expScreenDataException.UserErrorMessage)
            Catch exception As System.Exception
                _cfg.SetAbortAndClose(exception)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' HasNoTaxCapitalGainPropertyImprovement is the inverse flag: it is True when the
        ''' HasTaxCapitalGainPropertyImprovement field matches False. The other two flags are True
        ''' when their fields match True.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields
                Return New State(HasNoTaxCapitalGainPropertyImprovement:=.HasTaxCapitalGainPropertyImprovement.ExactMatch(False),
                                IsNotValidNationality:=.IsNotValidNationality.ExactMatch(True),
                                TaxReturnStatusID_IsFinal:=.TaxReturnStatusID_IsFinal.ExactMatch(True))

            End With

        End Function

        ''' <summary>
        ''' Returns at once while Refresh is updating tab filters. The add button ignores
        ''' HasNoTaxCapitalGainPropertyImprovement, so an improvement can still be added to a
        ''' property that has none; only an invalid nationality or a final return denies it.
        ''' </summary>
        Public Sub RefreshState()
            Try

                If _cfg.IsScreenTabFilterRefreshInProgress Then
                    Return
                End If

                With _cfg.Fields
                    _currentState = GetState()

                    .Main_AddTaxCapitalGainPropertyImprovementButton.ControlPermissions.ResetState()

                    If _currentState.IsNotValidNationality Then

                        .Main_AddTaxCapitalGainPropertyImprovementButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Denied

                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then

                        .Main_AddTaxCapitalGainPropertyImprovementButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Denied

                    End If

                    .Main_AddTaxCapitalGainPropertyImprovementButton.ControlPermissions.ApplyPermissionType()

                End With
            Catch expScreenDataException As ScreenDataException
                _cfg.SetAbortAndClose(expScreenDataException, expScreenDataException.Message, expScreenDataException.ParameterText, expScreenDataException.UserErrorMessage)
            Catch exception As System.Exception
                _cfg.SetAbortAndClose(exception)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' DialogResult is set before Close, so the caller's OpenDialog sees Cancel.
        ''' </summary>
        Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With

        End Sub


    End Class

End Namespace
