' Drives the screen that lists the improvements of one selected tax property, where users add,
' open and cancel improvement records. Adding or editing opens a child editor dialog, and
' afterwards the whole screen is refreshed unless the dialog came back cancelled without a row
' version validation. A change in the property filter combo clears the grid's cached data and
' rebuilds the grid. Permissions are worked out from a State snapshot built by GetState:
' RefreshState sets them for the add button, and RefreshState_Grid sets them for the grid and its
' edit column. The handlers record errors on the configuration through SetAbortAndClose and report
' them through ScreenCriticalError once an abort has been set.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids.GridTypeAheads
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_PropertyImprovement.Editor

''' <summary>
''' Keeps no data of its own besides the configuration and the last State snapshot, and reaches
''' every control and every data cache through _cfg.
''' </summary>
Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Only RefreshState sets this, through the auto-property's backing field, so it holds all
    ''' False until that method runs; RefreshState_Grid builds its own snapshot and does not update
    ''' it.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Opens the editor in add mode with only the TaxPropertyID that is currently selected in the
    ''' filter combo.
    ''' </summary>
    Public Sub MAIN_ADDTAXPROPERTYIMPROVEMENTBUTTON_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Dim ResultParam As RalnoRo.WinForms.Layout.Screens.ScreenResult
            ' ------------------------------------------------------------------------------------- '
            ResultParam = App.MainForm.OpenDialog(GetType(Main.Screens.TaxPropertyImprovement.Editor.Configuration), New Main.Screens.TaxPropertyImprovement.Editor.SpawnParameters With { .TaxPropertyID = _cfg.Fields.Main_TaxPropertyIDFilterComboBox.SelectedValue })
            ' - Check for Modified Data -
            If (ResultParam.Result <> DialogResult.Cancel OrElse ResultParam.HasRowVersionValidation) Then
                Call _cfg.Refresh()
            End If
        End With
    End Sub

    ''' <summary>
    ''' F11 only highlights the cancel button, and Alt+C cancels only when that button's current
    ''' permission is Edit; every other key falls through with no effect.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg
                ' ------------------------------ Setup HotKeys on screen ----------------------------- '
                If e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt AndAlso e.KeyCode = Keys.C Then
                    If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit Then
                        _cfg.Fields.MainCancelButton.Select()
                        ' The handler is called directly with Nothing arguments, which is fine
                        ' because CancelButton_Click reads neither of them.
                        _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                Else
                End If
            End With
        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            ' Screen data errors keep their parameter text and user message for the critical error
            ' report, while any other exception is recorded as it is.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                Call MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub
#Region "-- Tab Grid Events --"
    ' GRIDS
    Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
        ' The method returns early while Configuration.Refresh is reloading filter data or while
        ' the combo handler holds the tally open, because both of those callers run this method
        ' again once their work is done.
        If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then Return
        ' When the filters are invalid, the grid is emptied and denied access instead of being
        ' loaded.
        If _cfg.DataBinder.MainTabFilters_IsValid Then

            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If
            ' State permissions are applied before any data reload, so that each row is loaded
            ' under the current edit rules.
            _cfg.BusinessLogic.RefreshState_Grid()
            ' Data is reloaded only on the first load, when the grid is dirty, or when its cached
            ' data is invalid; in every other case the rows already in the grid are kept.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()
                ' This brings back the Edit dependency that the invalid-filter branch below sets
                ' to AccessDenied.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            End If
        Else
            _cfg.Fields.Grid.Clear()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
        End If
    End Sub
    ''' <summary>
    ''' Builds its own State rather than reading CurrentState, so the grid permissions come out
    ''' right even before RefreshState has run.
    ''' </summary>
    Sub RefreshState_Grid()
        Try
            With _cfg.Fields
                Dim gridState As State = GetState()

                ' --------------------------------- GRID Permissions --------------------------------- '

                ' Reset All Field Permissions - to allow setting State Permissions
                _cfg.Fields.Grid.ControlPermissions.ResetState()

                Fields.Grid_Columns.EditTaxPropertyImprovementButton.ControlPermissions.ResetState()

                ' With no improvements at all, the whole grid is denied access.
                If gridState.HasNoTaxPropertyImprovement Then
                    .Grid.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied

                End If
                ' An invalid nationality and a final return status both deny the edit column, and
                ' each sets the same value, so their order does not matter.
                If gridState.IsNotValidNationality Then
                    Fields.Grid_Columns.EditTaxPropertyImprovementButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied

                End If
                If gridState.TaxReturnStatusID_IsFinal Then
                    Fields.Grid_Columns.EditTaxPropertyImprovementButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied

                End If
                ' Only the edit column's permissions are applied here.
                Fields.Grid_Columns.EditTaxPropertyImprovementButton.ControlPermissions.ApplyPermissionType()

            End With
        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                Call MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub
    ''' <summary>
    ''' The button is chosen by its name string; an unknown name, or a row without a
    ''' TaxPropertyImprovementID, does nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
        With _cfg.Fields
            ' ------------------------------------------------------------------------ '
            Select Case buttonName
                    ' ------------------------------------------------------------------------------------------------------------------------------------- '
                    ' ------------------------------------------------------ ! Execute Screen - Button ! ----------------------------------------------------- '
                    ' ---------------------------------------------------- ! Button Select Code Begins HERE ! ------------------------------------------------ '
                    ' ------------------------------------------------------------------------------------------------------------------------------------- '
                Case "GRID_EDITTAXPROPERTYIMPROVEMENTBUTTON"

                    ' -- User has selected option to OPEN a existing Screen
                    If row.Value(Fields.Grid_Columns.TaxPropertyImprovementID) IsNot Nothing Then
                        Dim screenResult = App.MainForm.OpenDialog(
                            GetType(Main.Screens.TaxPropertyImprovement.Editor.Configuration),
                            New Main.Screens.TaxPropertyImprovement.Editor.SpawnParameters With {.TaxPropertyImprovementID = row.Value(Fields.Grid_Columns.TaxPropertyImprovementID)})

                        ' Uses the same refresh rule as the add button: any result except Cancel,
                        ' or a result carrying row version validation.
                        If screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If
                    End If


            End Select

        End With
    End Sub
    ''' <summary>
    ''' A double-click acts as the edit button, but only when the edit column has Edit permission,
    ''' or NoPostBack on a column that is neither a data action nor modal.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
        With _cfg.Fields
            If Fields.Grid_Columns.EditTaxPropertyImprovementButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit OrElse
            (Fields.Grid_Columns.EditTaxPropertyImprovementButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.NoPostBack AndAlso Not Fields.Grid_Columns.EditTaxPropertyImprovementButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditTaxPropertyImprovementButton.ControlPermissions.IsModal) Then '--- If user has Edit permission
                Call Grid_ButtonClick(sender, "GRID_EDITTAXPROPERTYIMPROVEMENTBUTTON", row)
            End If
        End With
    End Sub

#End Region
    ''' <summary>
    ''' The tally is raised while the cache is cleared so that any grid refresh set off during that
    ''' step returns early; it must be lowered again before the explicit refresh call, or that call
    ''' would return early too.
    ''' </summary>
    Public Sub Main_TaxPropertyIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.TabFilterEventTally.Increment()
                Grid_DATA.CacheItem = Nothing
                _cfg.TabFilterEventTally.Decrement()
                _cfg.BusinessLogic.RefreshGrids_MainTab(sender, e)
            End With
        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                Call MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#Region "-- Entity State --"
    ''' <summary>
    ''' Each flag is True only when ExactMatch matches the field against the given literal; note
    ''' that HasNoTaxPropertyImprovement is True when HasTaxPropertyImprovement matches False.
    ''' </summary>
    Protected Function GetState() As State
        With Me._cfg.Fields
            ' - Return the current State
            Return New State(
                HasNoTaxPropertyImprovement:=GeneralHelpers.ExactMatch(.HasTaxPropertyImprovement, False),
                IsNotValidNationality:=GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
                TaxReturnStatusID_IsFinal:=GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True)
            )
        End With
    End Function
    Public Sub RefreshState()
        Try
            ' Skipped while tab filter data is loading, because Configuration.Refresh calls this
            ' method again after that load.
            If _cfg.IsScreenTabFilterRefreshInProgress Then Return

            With _cfg.Fields
                _currentState = GetState()

                ' Reset All Field Permissions 
                .Main_AddTaxPropertyImprovementButton.ControlPermissions.ResetState()

                If CurrentState.IsNotValidNationality Then
                    .Main_AddTaxPropertyImprovementButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                End If
                If CurrentState.TaxReturnStatusID_IsFinal Then
                    .Main_AddTaxPropertyImprovementButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                End If
                .Main_AddTaxPropertyImprovementButton.ControlPermissions.ApplyPermissionType()
            End With
        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                Call MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Ignores sender and e, which lets KeyDown call it with Nothing for both.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

End Class
End Namespace
