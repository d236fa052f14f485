' Drives the non-US self-employment expense list: it opens the expense editor dialog to add or
' edit an expense, turns the current field values into a State, and turns that State into
' permissions on the add button, the grid and two grid columns. A change in the filter combo goes
' to RefreshGrids_MainTab, which reloads the grid only when the filters are valid and the data
' needs it. Configuration owns the shared flags read here, such as
' IsScreenTabFilterRefreshInProgress and TabFilterEventTally, and calls these methods from its
' Refresh. Handlers with a Try record errors through SetAbortAndClose and raise the main form's
' critical error handler in Finally.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxSelfEmploymentExpense_NonUS.Editor

Namespace TaxReturn_NonUSSelfEmploymentExpense.Editor
    Public Class BusinessLogic
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Snapshot taken by the last RefreshState; until then it is the structure's default, with
        ''' every flag False.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub MAIN_ADDTAXSELFEMPLOYMENTEXPENSE_NONUSBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Opens the editor for a new expense, passing the return and the self-employment
                ' currently picked in the filter combo.
                Dim result = App.MainForm.OpenDialog(GetType(Screens.TaxSelfEmploymentExpense_NonUS.Editor.Configuration), New Screens.TaxSelfEmploymentExpense_NonUS.Editor.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID, .TaxSelfEmploymentID = _cfg.Fields.Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue})
                ' Refreshes unless the dialog was cancelled without a row version validation; for
                ' example, Cancel with HasRowVersionValidation True still refreshes.
                If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
            End With
        End Sub

        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    ' F11 only highlights Cancel and takes no action.
                    If e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                        Return
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        ' Alt+C acts as a click on Cancel, but only when that button has full
                        ' access; both shortcuts return once handled.
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' CALL CRITICAL ERROR HANDLER IF CALLED IN FINALLY BLOCK. SEE BaseController FOR EXPLANATION
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
            ' Skips while Configuration is rebinding the tab filters or while a filter handler
            ' still holds the tally, so the grid is refreshed once after the filters settle.
            If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then
                Return
            End If

            If _cfg.DataBinder.MainTabFilters_IsValid Then
                ' The grid is initialised once, on the first pass with valid filters.
                If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

                ' Permissions are recomputed on every pass, even when the data is kept.
                _cfg.BusinessLogic.RefreshState_Grid()

                ' Data is reloaded only before the screen is initialised, after grid edits, or
                ' when the cached grid data is not valid; otherwise the current rows stay.
                If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                    _cfg.DataBinder.Refresh_Grid()
                    _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.FullAccess
                End If
            Else
                ' With invalid filters the rows are cleared and the grid is denied through its
                ' dependency permission, which the valid branch lifts again after a reload.
                _cfg.Fields.Grid.Clear()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.AccessDenied
            End If
        End Sub

        Public Sub RefreshState_Grid()
            Try
                With _cfg.Fields
                    Dim state = GetState()

                    ' Resets come first so that denials from an earlier state do not carry over
                    ' when a flag is now False.
                    .Grid.ControlPermissions.ResetState()
                    Fields.Grid_Columns.EditTaxSelfEmploymentExpense_NonUSButton.ControlPermissions.ResetState()
                    Fields.Grid_Columns.PriorYearExpenseAmtUSD.ControlPermissions.ResetState()

                    If state.HasNoTaxSelfEmploymentExpense_NonUS Then
                        .Grid.ControlPermissions.StatePermissionType = PermissionType.AccessDenied
                    End If

                    If state.HasNoProformaData Then
                        Fields.Grid_Columns.PriorYearExpenseAmtUSD.ControlPermissions.StatePermissionType = PermissionType.AccessDenied
                    End If

                    ' An invalid nationality or a final return each deny editing; these checks
                    ' only ever deny, so their order has no effect.
                    If state.IsNotValidNationality Then
                        Fields.Grid_Columns.EditTaxSelfEmploymentExpense_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.AccessDenied
                    End If

                    If state.TaxReturnStatusID_IsFinal Then
                        Fields.Grid_Columns.EditTaxSelfEmploymentExpense_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.AccessDenied
                    End If

                    ' Applies the combined permission to the two columns once every flag has been
                    ' set.
                    Fields.Grid_Columns.EditTaxSelfEmploymentExpense_NonUSButton.ControlPermissions.ApplyPermissionType()
                    Fields.Grid_Columns.PriorYearExpenseAmtUSD.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' CALL CRITICAL ERROR HANDLER IF CALLED IN FINALLY BLOCK. SEE BaseController FOR EXPLANATION
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    ' Grid_RowDoubleClick passes this same name, so the two must match.
                    Case "GRID_EDITTAXSELFEMPLOYMENTEXPENSE_NONUSBUTTON"
                        ' A row with no expense ID opens nothing.
                        If row.Value(Fields.Grid_Columns.TaxSelfEmploymentExpenseID) IsNot Nothing Then
                            Dim result = App.MainForm.OpenDialog(GetType(Screens.TaxSelfEmploymentExpense_NonUS.Editor.Configuration), New Screens.TaxSelfEmploymentExpense_NonUS.Editor.SpawnParameters With {.TaxSelfEmploymentExpenseID = CType(row.Value(Fields.Grid_Columns.TaxSelfEmploymentExpenseID), Integer?)})
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
                        End If
                End Select
            End With
        End Sub

        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields
                ' Opens the editor when the edit button has full access, or when it is read-only,
                ' is not a data action and is not modal.
                If Fields.Grid_Columns.EditTaxSelfEmploymentExpense_NonUSButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess OrElse
                   (Fields.Grid_Columns.EditTaxSelfEmploymentExpense_NonUSButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.EditTaxSelfEmploymentExpense_NonUSButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditTaxSelfEmploymentExpense_NonUSButton.ControlPermissions.IsModal) Then
                    Me.Grid_ButtonClick(sender, "GRID_EDITTAXSELFEMPLOYMENTEXPENSE_NONUSBUTTON", row)
                End If
            End With
        End Sub

        Public Sub Main_TaxSelfEmploymentIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' While the tally is raised, any RefreshGrids_MainTab that runs in between
                    ' returns early; the explicit call below refreshes once it has dropped.
                    _cfg.TabFilterEventTally.Increment()

                    ' Drops the cached grid rows of the previous selection before the grid is
                    ' refreshed.
                    Grid_DATA.CacheItem = Nothing

                    _cfg.TabFilterEventTally.Decrement()
                    _cfg.BusinessLogic.RefreshGrids_MainTab(sender, e)
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' CALL CRITICAL ERROR HANDLER IF CALLED IN FINALLY BLOCK. SEE BaseController FOR EXPLANATION
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Each flag is True only when ExactMatch finds the field equal to the given constant; the
        ''' first two turn the Has fields into HasNo flags, and the arguments follow State's
        ''' constructor order.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(
                    GeneralHelpers.ExactMatch(.HasProformaData, False),
                    GeneralHelpers.ExactMatch(.HasTaxSelfEmploymentExpense_NonUS, False),
                    GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
                    GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))
            End With
        End Function

        Public Sub RefreshState()
            Try
                ' Skipped while tab filters are rebound; Configuration.Refresh calls it again
                ' after clearing that flag.
                If _cfg.IsScreenTabFilterRefreshInProgress Then Return

                With _cfg.Fields
                    ' Kept in _currentState so that CurrentState exposes the last computed flags.
                    _currentState = GetState()

                    .Main_AddTaxSelfEmploymentExpense_NonUSButton.ControlPermissions.ResetState()

                    If _currentState.IsNotValidNationality Then
                        .Main_AddTaxSelfEmploymentExpense_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.AccessDenied
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .Main_AddTaxSelfEmploymentExpense_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.AccessDenied
                    End If

                    .Main_AddTaxSelfEmploymentExpense_NonUSButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' CALL CRITICAL ERROR HANDLER IF CALLED IN FINALLY BLOCK. SEE BaseController FOR EXPLANATION
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ' Handle "Cancel" hyperlink clicked.
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' The result is set before Close so that the opener's OpenDialog sees Cancel.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub
    End Class
End Namespace
