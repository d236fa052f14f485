' Runs the editor screen that lists a tax return's self-employment expense records in a grid,
' filtered by a self-employment combo on the main tab. Every handler works through the shared
' Configuration: its fields, its data binder, its dialog form and its abort flag. Add and edit
' open the child editor as a dialog and then call Refresh, which reloads the grid through
' RefreshGrids_MainTab. A filter change drops the grid cache, reloads the grid and then recomputes
' the locks in RefreshState. Each handler that has a Try records a failure with SetAbortAndClose,
' and its Finally reports it to MainForm when the abort flag is set.
Imports RalnoRo
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_USSelfEmploymentExpense.Editor

    ''' <summary>
    ''' Screen logic of the section editor: answers mark the screen dirty, Save and Cancel, the
    ''' section's child records
    ''' and the locks worked out from the State flags, as in the sibling section editors.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Stays Nothing until RefreshState first runs, and only RefreshState assigns it.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                With _cfg
                    ' Only one branch runs per key press; F7 and F8 move focus from the active
                    ' control in opposite directions, and F11 only highlights Cancel without
                    ' pressing it.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F11 Then
                        .Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt AndAlso e.KeyCode = Keys.C Then
                        ' While Cancel's permission is anything but Granted, Alt+C does nothing.
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Granted Then
                            .Fields.MainCancelButton.Select()
                            ' The arguments are Nothing because CancelButton_Click reads neither
                            ' of them.
                            CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch sdx As ScreenDataException
                ' A ScreenDataException passes its own message, parameter text and user message;
                ' any other exception is recorded as it stands.
                _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Finally runs after either Catch, but the critical error is raised only when
                ' SetAbortAndClose has set the flag.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
            ' Returns while Refresh rebuilds the filters; Refresh loads the grid once they settle.
            If _cfg.IsScreenTabFilterRefreshInProgress Then Return
            With _cfg.Fields
                ' The grid is initialised on the first call only.
                If Not .Grid.IsInitialised Then .Grid.Initialise()
                ' OrElse stops at the first true test, so IsValid runs only when the screen is
                ' initialised and the grid is clean; a stale cache item is cleared by IsValid
                ' itself, and that forces the reload.
                If Not _cfg.IsInitialised OrElse .Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                    ' The grid lists the records of the self-employment chosen in the tab filter.
                    If _cfg.DataBinder.MainTabFilters_IsValid() Then
                        _cfg.DataBinder.Refresh_Grid()
                    Else
                        ' Clearing keeps rows of an earlier filter choice from staying on screen
                        ' while no valid choice is made.
                        .Grid.Clear()
                    End If
                End If
            End With
        End Sub

        Public Sub MAIN_ADDTAXSELFEMPLOYMENTEXPENSE_USBUTTON_Click(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' A new record of the section belongs to this return; the grid is reloaded afterwards.
                    RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.TaxSelfEmploymentExpense_US.Editor.Configuration), New Screens.TaxSelfEmploymentExpense_US.Editor.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID})
                    ' Refresh runs after OpenDialog returns, so records added in the child editor
                    ' show in the grid.
                    _cfg.Refresh()
                End With
            Catch sdx As ScreenDataException
                _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As WinForms.Controls.Grids.GridRow)
            Try
                Select Case buttonName
                    Case "GRID_EDITTAXSELFEMPLOYMENTEXPENSE_USBUTTON"
                        ' Rows without a self-employment ID are ignored.
                        If row.Value(Fields.Grid_Columns.TaxSelfEmploymentID) IsNot Nothing Then
                            ' Unlike the add button, the edit path passes the row's
                            ' TaxSelfEmploymentID rather than the return's TaxReturnID.
                            RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.TaxSelfEmploymentExpense_US.Editor.Configuration), New Screens.TaxSelfEmploymentExpense_US.Editor.SpawnParameters With {.TaxSelfEmploymentID = row.Value(Fields.Grid_Columns.TaxSelfEmploymentID)})
                            _cfg.Refresh()
                        End If
                End Select
            Catch sdx As ScreenDataException
                _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Friend Sub Grid_RowDoubleClick(sender As Object, row As WinForms.Controls.Grids.GridRow)
            ' A double click does what the row's edit button does.
            Grid_ButtonClick(sender, "GRID_EDITTAXSELFEMPLOYMENTEXPENSE_USBUTTON", row)
        End Sub

        Public Sub Main_TaxSelfEmploymentIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                ' A new filter choice reloads the grid.
                Grid_DATA.CacheItem = Nothing
                RefreshGrids_MainTab(Nothing, Nothing)
                ' The locks are recomputed after the reload, from the fields as they now stand.
                RefreshState()
            Catch sdx As ScreenDataException
                _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Holds the last dirty flag read from the data binder and changes only when the binder
        ''' reports a different value.
        ''' </summary>
        Private _isDirty As Boolean

        ''' <summary>
        ''' Sets the modal permissions of Save and Cancel from the dirty flag; the state locks are set in
        ''' RefreshState.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                If isDirty <> _isDirty Then _isDirty = isDirty
                ' Cancel shows its default caption while nothing has changed.
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel is granted modally whether or not anything has changed, so the dialog can
                ' always be left.
                .MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Granted
            End With
        End Sub

        ''' <summary>
        ''' The argument order is the State constructor's.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(GeneralHelpers.ExactMatch(.HasProformaData, False),
                    GeneralHelpers.ExactMatch(.HasTaxSelfEmploymentExpense_US, False),
                    GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
                    GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))
            End With
        End Function

        ''' <summary>
        ''' Resets every lock, then each true flag denies the controls it governs: a final return or an invalid
        ''' nationality locks the whole section, an answer other than Yes locks the fields of that answer.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()
                    ' Resetting first lets a lock lift once its flag turns false on a later call.
                    .Main_TaxSelfEmploymentIDFilterComboBox.ControlPermissions.ResetState()
                    .Main_AddTaxSelfEmploymentExpense_USButton.ControlPermissions.ResetState()
                    ' Each of the two flags denies the same controls, so either one alone locks
                    ' the filter and the add button, and both together give the same result.
                    If _currentState.IsNotValidNationality Then .Main_TaxSelfEmploymentIDFilterComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    If _currentState.TaxReturnStatusID_IsFinal Then .Main_TaxSelfEmploymentIDFilterComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    If _currentState.IsNotValidNationality Then .Main_AddTaxSelfEmploymentExpense_USButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    If _currentState.TaxReturnStatusID_IsFinal Then .Main_AddTaxSelfEmploymentExpense_USButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Denied
                    ' The permissions are applied once at the end, after every flag has had its
                    ' say.
                    .Main_TaxSelfEmploymentIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                    .Main_AddTaxSelfEmploymentExpense_USButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch sdx As ScreenDataException
                _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' No Try here: when KeyDown calls this method, KeyDown's own handler catches any failure.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            ' DialogResult is set before Close, so the code that opened the dialog sees it as
            ' cancelled.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End Sub

    End Class

End Namespace
