' Handles the events of a screen that lists US self-employment vehicles for a tax return. Adding
' or editing a vehicle opens the vehicle editor dialog and refreshes this screen afterwards, a
' filter combo box reloads the grid, and keyboard shortcuts drive the cancel button. GetState
' turns field values into a State snapshot, which RefreshState and RefreshState_Grid use to hide
' the add button, the grid or its edit button column. Every handler with error trapping records
' the exception on the shared configuration with SetAbortAndClose, and the screen is flagged as a
' critical error once the abort flag is set. Grid refreshes are skipped while the configuration is
' reloading its tab filters or while a filter event is being counted.
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Main.Screens.TaxSelfEmploymentVehicle_US

Namespace TaxReturn_USSelfEmploymentVehicle.Editor
Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration that gives access to the fields, data binder and dialog form,
    ''' and holds the abort flag that every handler checks.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Snapshot stored by the last RefreshState call; before the first call it is the default
    ''' State, with all flags False.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub
	
	
	'*************************************************************************************************
    'Backing logic for Button Routine:  ADDTAXSELFEMPLOYMENTVEHICLE_USBUTTON
    '*************************************************************************************************
    Public Sub MAIN_ADDTAXSELFEMPLOYMENTVEHICLE_USBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            ' Opens the vehicle editor for the current return, preset to the self-employment
            ' record chosen in the filter combo box.
            With RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxSelfEmploymentVehicle_US.Editor.Configuration), New TELRAREL.Main.Screens.TaxSelfEmploymentVehicle_US.Editor.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID, .TaxSelfEmploymentID = _cfg.Fields.Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue})
                ' Refreshes unless the dialog was cancelled without row version validation: OK
                ' refreshes, Cancel with HasRowVersionValidation True also refreshes, and a plain
                ' Cancel does nothing.
                If Not (.Result = System.Windows.Forms.DialogResult.Cancel AndAlso Not .HasRowVersionValidation) Then _cfg.Refresh()
            End With
        End With
    End Sub
	
    Public Sub KeyDown(ByVal e As KeyEventArgs)
        Try
            With _cfg
                ' Select Case True runs only the first case whose condition is true.
                Select Case True
                    Case e.KeyCode = Keys.F11
                        _cfg.Fields.MainCancelButton.Highlight()
                    ' The comparison binds tighter than And, so this reads as Alt pressed and key
                    ' C; the cancel action runs only when the button has Normal permission, as a
                    ' click would.
                    Case e.Alt And e.KeyCode = Keys.C
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                End Select
            End With
        Catch ex As Common.Structures.ScreenDataException
            ' ScreenDataException carries its own parameter and user message text, while any other
            ' exception is recorded with defaults. The Finally test reads the shared flag, so it
            ' also fires if an earlier step had already set it.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub RefreshGrids_MainTab(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Filter changes made by Configuration.Refresh, or raised while the filter handler holds
        ' the tally, return here; Refresh calls this method once itself after the filters are
        ' loaded.
        If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then Exit Sub

        ' With invalid filters the grid is emptied and hidden through its dependency permission;
        ' with valid ones it is shown again after reloading.
        If _cfg.DataBinder.MainTabFilters_IsValid() Then
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
            _cfg.BusinessLogic.RefreshState_Grid()
            ' Data is reloaded on the first showing, when edits have made the grid dirty, or when
            ' the cached grid data is no longer valid; otherwise only the row state is recomputed.
            If (Not _cfg.IsInitialised) OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
            End If
        Else
            _cfg.Fields.Grid.Clear()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        End If
    End Sub
	
	
	
    Public Sub RefreshState_Grid()
        Try
            With _cfg.Fields
                Dim gridState = GetState()

                ' Both permission states are reset first, so a flag that has cleared since the
                ' last call no longer hides anything; any one true flag is enough to hide.
                .Grid.ControlPermissions.ResetState()
                Fields.Grid_Columns.EditTaxSelfEmploymentVehicle_USButton.ControlPermissions.ResetState()
                ' Example: a return with no vehicles hides the whole grid, while a final return
                ' leaves the grid visible but hides the edit button column.
                If gridState.HasNoTaxSelfEmploymentVehicle_US Then .Grid.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                If gridState.IsNotValidNationality Then Fields.Grid_Columns.EditTaxSelfEmploymentVehicle_USButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                If gridState.TaxReturnStatusID_IsFinal Then Fields.Grid_Columns.EditTaxSelfEmploymentVehicle_USButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                Fields.Grid_Columns.EditTaxSelfEmploymentVehicle_USButton.ControlPermissions.ApplyPermissionType()
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case "GRID_EDITTAXSELFEMPLOYMENTVEHICLE_USBUTTON"
                    ' Rows without a vehicle ID, and any other button name, are ignored.
                    If row.Value(Fields.Grid_Columns.TaxSelfEmploymentVehicleID) IsNot Nothing Then
                        With RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxSelfEmploymentVehicle_US.Editor.Configuration), New TELRAREL.Main.Screens.TaxSelfEmploymentVehicle_US.Editor.SpawnParameters With {.TaxSelfEmploymentVehicleID = row.Value(Fields.Grid_Columns.TaxSelfEmploymentVehicleID)})
                            ' Same refresh rule as the add button.
                            If Not (.Result = System.Windows.Forms.DialogResult.Cancel AndAlso Not .HasRowVersionValidation) Then _cfg.Refresh()
                        End With
                    End If
            End Select
        End With
    End Sub
	
    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
        With _cfg.Fields
            ' AndAlso binds tighter than OrElse, so Normal permission always opens the editor,
            ' ReadOnly opens it only if the button is neither a data action nor modal, and any
            ' other permission never does.
            If Fields.Grid_Columns.EditTaxSelfEmploymentVehicle_USButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal OrElse Fields.Grid_Columns.EditTaxSelfEmploymentVehicle_USButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly AndAlso (Not Fields.Grid_Columns.EditTaxSelfEmploymentVehicle_USButton.IsDataAction) AndAlso (Not Fields.Grid_Columns.EditTaxSelfEmploymentVehicle_USButton.ControlPermissions.IsModal) Then
                Grid_ButtonClick(sender, "GRID_EDITTAXSELFEMPLOYMENTVEHICLE_USBUTTON", row)
            End If
        End With
    End Sub

	
	
	'*************************************************************************************************
    'Backing logic for Combobox Routine:  TaxSelfEmploymentIDFilterComboBox
    '*************************************************************************************************
    Public Sub Main_TaxSelfEmploymentIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                ' The tally is raised while the grid cache item is dropped, so any filter event
                ' fired in between makes RefreshGrids_MainTab return early; the grid is then
                ' refreshed once for the new selection.
                _cfg.TabFilterEventTally.Increment()
                Grid_DATA.CacheItem = Nothing
                _cfg.TabFilterEventTally.Decrement()
                _cfg.BusinessLogic.RefreshGrids_MainTab(sender, e)
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

	Protected Overloads Function GetState() As State
        With _cfg.Fields
            ' Each flag is true only when ExactMatch reports that the field matches the given
            ' value, so HasNoTaxSelfEmploymentVehicle_US comes from the Has field matching False.
            Return New State(HasNoTaxSelfEmploymentVehicle_US:=TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.HasTaxSelfEmploymentVehicle_US, False), _
							 IsNotValidNationality:=TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.IsNotValidNationality, True), _
							 TaxReturnStatusID_IsFinal:=TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))
        End With
	End Function

    Public Sub RefreshState()
	
        Try
            ' Skipped during the tab filter reload; Configuration.Refresh calls this again after
            ' the flag is cleared.
            If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub

            With _cfg.Fields
                ' Kept in _currentState so other code can read the last snapshot through
                ' CurrentState.
                _currentState = GetState()
				
				.Main_AddTaxSelfEmploymentVehicle_USButton.ControlPermissions.ResetState()
                ' The add button is hidden when the nationality is not valid or the return is
                ' final; unlike the grid, it does not depend on whether any vehicles exist.
                If _currentState.IsNotValidNationality Then .Main_AddTaxSelfEmploymentVehicle_USButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				If _currentState.TaxReturnStatusID_IsFinal Then .Main_AddTaxSelfEmploymentVehicle_USButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				.Main_AddTaxSelfEmploymentVehicle_USButton.ControlPermissions.ApplyPermissionType()
				
            End With
			
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Private _currentState As State
	
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            ' DialogResult is set before Close so the code that opened this dialog sees Cancel;
            ' KeyDown calls this with Nothing arguments, which are not used.
            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub
End Class

End Namespace
