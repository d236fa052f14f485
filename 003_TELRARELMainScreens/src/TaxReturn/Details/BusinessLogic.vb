' Handles the tax return details screen's button clicks, keyboard shortcuts and grid refreshes,
' reaching the screen's fields, data binder and other business logic through the Configuration
' held in _cfg. The four navigation buttons open another screen keyed by TaxReturnID or ClientID
' from the current fields, each passing allowMultipleInstances False. The confirm, complete and
' cancel buttons first check that exactly one flag of a pair is set, and report a runtime error
' instead of acting when that fails. Grid refreshes initialise a grid on first use and reload it
' only when the screen is uninitialised, the grid is dirty or its data is not valid. Key handling
' and state refresh turn any exception into an abort-and-close on _cfg, and their Finally blocks
' then raise the screen critical error.
Option Explicit On

Namespace TaxReturn.Details
Partial Public Class BusinessLogic

    ''' <summary>
    ''' Shared by every handler in this class; being ReadOnly, it keeps the instance given to the
    ''' constructor for the object's lifetime.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Backs CurrentState, which exposes it read-only within the assembly.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' Stores the configuration and does no other work, so no field or grid is touched at
    ''' construction.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub


    '++START CUSTOM CODE


    Friend Sub TabChanged(sender As Object, e As EventArgs)
        ' A tab switch refreshes the whole configuration, not just the grid on the newly selected
        ' tab.
        _cfg.Refresh
    End Sub

    Public Sub EDITTAXRETURNFILEBUTTON_Click(sender As Object, e As EventArgs)

        Dim f As Fields = _cfg.Fields

        ' The tax return file screen is keyed by this screen's TaxReturnID.
        RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.TaxReturnFile.Details.Configuration), New Screens.TaxReturnFile.Details.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID}, allowMultipleInstances:=False)

    End Sub


    Public Sub VIEWCHANGELOGBUTTON_Click(sender As Object, e As EventArgs)
        Dim f As Fields = _cfg.Fields

        ' The change log list is filtered by the current TaxReturnID.
        RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.ChangeLog.List.Configuration), New Screens.ChangeLog.List.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID}, allowMultipleInstances:=False)
    End Sub
    Public Sub VIEWPROJECTBUTTON_Click(sender As Object, e As EventArgs)
        Dim f As Fields = _cfg.Fields

        ' The project list is filtered by ClientID, so it shows the client's projects rather than
        ' only this return's.
        RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.Project.List.Configuration), New Screens.Project.List.SpawnParameters With {.ClientID = _cfg.Fields.ClientID}, allowMultipleInstances:=False)
    End Sub
    Public Sub MAIN_EDITCLIENTBUTTON_Click(sender As Object, e As EventArgs)
        Dim f As Fields = _cfg.Fields

        ' Opens the client details screen for the ClientID held on this return.
        RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.Client.Details.Configuration), New Screens.Client.Details.SpawnParameters With {.ClientID = _cfg.Fields.ClientID}, allowMultipleInstances:=False)
    End Sub
    ''' <summary>
    ''' Acts as a toggle: IsNotConfirmed leads to Confirm and IsConfirmed leads to ReOpen, so the
    ''' same button both confirms and reopens.
    ''' </summary>
    Public Sub ConfirmButton_Click(sender As Object, e As EventArgs)
        Dim f As Fields = _cfg.Fields

        Dim isNotConfirmed As Boolean = f.IsNotConfirmed.Value
        Dim isConfirmed As Boolean = f.IsConfirmed.Value
        Dim actions As Boolean() = {isNotConfirmed, isConfirmed}
        ' The two flags are passed to BoolCount as an array, and its result decides whether to
        ' act; per the messages below, a result of 2 from both flags being set selects the "more
        ' than one" text and a result of 0 selects the "no valid action" text.
        Dim validActionCount As Integer = TELRAREL.Common.Helpers.GeneralHelpers.BoolCount(actions)

        ' The message is both logged through LogScreenRuntimeError and shown in an OK box, and the
        ' handler then returns without calling any business logic action.
        If validActionCount <> 1 Then
            ' Log and throw unexpected case

            Dim msg As String = String.Empty

            If validActionCount = 0 Then msg = "There is no valid action for this button"
            If validActionCount > 1 Then msg = "There is more than one valid action for this button"

            TELRAREL.Main.MainForm.LogScreenRuntimeError(msg)

            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(msg)
            Exit Sub
        End If

        ' Past the guard only one flag can be true, so at most one of these two blocks runs.
        If isNotConfirmed Then
            _cfg.BusinessLogic.Confirm()
        End If

        If isConfirmed Then
            _cfg.BusinessLogic.ReOpen()
        End If
    End Sub
    Public Sub CompleteButton_Click(sender As Object, e As EventArgs)
        Dim f As Fields = _cfg.Fields

        Dim isNotComplete As Boolean = f.IsNotComplete.Value
        Dim isComplete As Boolean = f.IsComplete.Value
        Dim actions As Boolean() = {isNotComplete, isComplete}
        ' Same exactly-one guard as the confirm button, applied to the IsNotComplete and
        ' IsComplete pair.
        Dim validActionCount As Integer = TELRAREL.Common.Helpers.GeneralHelpers.BoolCount(actions)

        If validActionCount <> 1 Then
            ' Log and throw unexpected case

            Dim msg As String = String.Empty

            If validActionCount = 0 Then msg = "There is no valid action for this button"
            If validActionCount > 1 Then msg = "There is more than one valid action for this button"

            TELRAREL.Main.MainForm.LogScreenRuntimeError(msg)

            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(msg)
            Exit Sub
        End If

        If isNotComplete Then
            _cfg.BusinessLogic.Complete()
        End If

        If isComplete Then
            _cfg.BusinessLogic.Complete()
        End If
    End Sub
    Public Sub CancelTaxReturnButton_Click(sender As Object, e As EventArgs)
        Dim f As Fields = _cfg.Fields

        Dim isNotCancelled As Boolean = f.IsNotCancelled.Value
        Dim isCancelled As Boolean = f.IsCancelled.Value
        Dim actions As Boolean() = {isNotCancelled, isCancelled}
        ' Same exactly-one guard, applied to the IsNotCancelled and IsCancelled pair.
        Dim validActionCount As Integer = TELRAREL.Common.Helpers.GeneralHelpers.BoolCount(actions)

        If validActionCount <> 1 Then
            ' Log and throw unexpected case

            Dim msg As String = String.Empty

            If validActionCount = 0 Then msg = "There is no valid action for this button"
            If validActionCount > 1 Then msg = "There is more than one valid action for this button"

            TELRAREL.Main.MainForm.LogScreenRuntimeError(msg)

            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(msg)
            Exit Sub
        End If

        If isNotCancelled Then
            _cfg.BusinessLogic.Cancel()
        End If

        If isCancelled Then
            _cfg.BusinessLogic.Cancel()
        End If
    End Sub
    Public Sub ExportFrontloadChecklistButton_Click(sender As Object, e As EventArgs)
        Dim f As Fields = _cfg.Fields


        Try
            ' The report is built for this return's TaxReturnID value and handed to ReportHelper,
            ' whose OpenAsPDF returns False with an ErrorMessage instead of throwing for a failure
            ' it reports itself.
            Dim r = New RalnoRo.Reporting.Helpers.ReportHelper(New TELRAREL.Common.Reports.TaxReturn_FrontloadChecklist.Custom.Report(f.TaxReturnID.Value))
            If Not r.OpenAsPDF Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(r.ErrorMessage)
            End If
        Catch ex As TELRAREL.Common.Structures.CacheItemException
            MainForm.LogCustomMethodException(ex)
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage)
            Exit Sub
        Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbCrLf}{vbCrLf}{ex.Message}")
            Exit Sub
        End Try

        f = Nothing
    End Sub
    Public Sub Main_MarkAsReadyToSendToCCHButton_Click(sender As Object, e As EventArgs)
        Dim f As Fields = _cfg.Fields


        Try
            ' The pre-navigation custom method's result is kept on _cfg.CustomMethodResult; a
            ' failed result without a message exits silently, and one with a message shows it.
            _cfg.CustomMethodResult = _cfg.CustomMethods.MAIN_MARKASREADYTOSENDTOCCHBUTTON_PreNav(sender, e)
            If Not _cfg.CustomMethodResult.Success Then
                If _cfg.CustomMethodResult.HasMessage Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                End If
                Exit Sub
            End If
        Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"An error occurred while performing the pre navigation action:{vbCrLf}{vbCrLf}{ex.Message}")
            Exit Sub
        End Try

        ' The mark is only made when the custom method succeeded and the return is flagged
        ' IsNotReadyToSendToCCH; otherwise the click does nothing further.
        If f.IsNotReadyToSendToCCH.Value Then
            _cfg.BusinessLogic.MarkAsReadyToSendToCCH()
        End If


        f = Nothing
    End Sub
    Public Sub Main_ResetCCHExportStatusButton_Click(sender As Object, e As EventArgs)
        Dim f As Fields = _cfg.Fields

        ' Calls the reset with no flag check or prompt first.
        _cfg.BusinessLogic.ResetCCHExportStatus()
    End Sub
    Public Sub TaxReturnComplexity_TaxReturnComplexity_RefreshButton_Click(sender As Object, e As EventArgs)
        Dim f As Fields = _cfg.Fields

        _cfg.BusinessLogic.ProjectComplexity_Refresh()
    End Sub
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        Dim f As Fields = Nothing


        Try
            With _cfg
                ' F7 and F8 move focus backward and forward from the screen's active control.
                If e.KeyCode = Windows.Forms.Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, forward:=False)
                    Exit Sub
                ElseIf e.KeyCode = Windows.Forms.Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, forward:=True)
                    Exit Sub
                ElseIf e.KeyCode = Windows.Forms.Keys.F12 Then
                    ' F12 only focuses the selected tab's save button and does not click it; tab
                    ' names are compared as plain strings, so a tab with any other name gets
                    ' nothing.
                    If .Fields.Tabs.SelectedTab = "Main" Then
                        _cfg.Fields.MainSaveButton.Select()
                    End If
                    If .Fields.Tabs.SelectedTab = "Filing" Then
                        _cfg.Fields.FilingSaveButton.Select()
                    End If
                    If .Fields.Tabs.SelectedTab = "TaxReturnComplexity" Then
                        _cfg.Fields.TaxReturnComplexitySaveButton.Select()
                    End If
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.S Then
                    ' The save button is focused and its click handler run only when its current
                    ' permission is Enabled and its tab is selected, so a disabled save button is
                    ' never triggered from the keyboard.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    If .Fields.FilingSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Filing" Then
                        .Fields.FilingSaveButton.Select()
                        .BusinessLogic.FilingSaveButton_Click(Nothing, Nothing)
                    End If
                    If .Fields.TaxReturnComplexitySaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "TaxReturnComplexity" Then
                        .Fields.TaxReturnComplexitySaveButton.Select()
                        .BusinessLogic.TaxReturnComplexitySaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                ElseIf e.KeyCode = Windows.Forms.Keys.F11 Then
                    ' F11 mirrors F12 for the cancel buttons and also only moves focus.
                    If .Fields.Tabs.SelectedTab = "Main" Then
                        _cfg.Fields.MainCancelButton.Select()
                    End If
                    If .Fields.Tabs.SelectedTab = "Filing" Then
                        _cfg.Fields.FilingCancelButton.Select()
                    End If
                    If .Fields.Tabs.SelectedTab = "TaxReturnComplexity" Then
                        _cfg.Fields.TaxReturnComplexityCancelButton.Select()
                    End If
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.C Then
                    ' Each tab's Alt+C path checks its own cancel button's permission but then
                    ' runs the shared CancelButton_Click.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    If .Fields.FilingCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Filing" Then
                        .Fields.FilingCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    If .Fields.TaxReturnComplexityCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "TaxReturnComplexity" Then
                        .Fields.TaxReturnComplexityCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
            End With
        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            ' ScreenDataException passes its message, ParameterText and UserErrorMessage on to
            ' SetAbortAndClose; any other exception is passed alone.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' This checks the flag on _cfg rather than whether this call threw, and it runs on
            ' every exit, including the Exit Sub paths inside the Try.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            f = Nothing
        End Try
    End Sub

    '--END CUSTOM CODE

#Region " Tabs: Refresh Grids "

    ''' <summary>
    ''' Initialises the grid once, then recomputes its state permissions on every call, even when
    ''' the data itself is not reloaded.
    ''' </summary>
    Public Sub RefreshGrids_TaxReturnComplexityTab(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)

        If Not _cfg.Fields.TaxReturnComplexityGrid.IsInitialised Then _cfg.Fields.TaxReturnComplexityGrid.Initialise()

        _cfg.BusinessLogic.RefreshState_TaxReturnComplexityGrid()
        ' Reloads on first screen load, after an edit marks the grid dirty, or when
        ' TaxReturnComplexityGrid_DATA is no longer valid, then sets the grid's dependency
        ' permission to Enabled.
        If Not _cfg.IsInitialised OrElse _cfg.Fields.TaxReturnComplexityGrid.IsDirty OrElse Not TaxReturnComplexityGrid_DATA.IsValid Then

            _cfg.DataBinder.Refresh_TaxReturnComplexityGrid()

            _cfg.Fields.TaxReturnComplexityGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        End If

    End Sub


    ''' <summary>
    ''' Does nothing while a tab filter refresh is running or while TabFilterEventTally still holds
    ''' events, so the grid is not loaded against filters that are about to change.
    ''' </summary>
    Public Sub RefreshGrids_TaxReturn_WinScreenTab(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)
        ' Refresh the grid unless it is already initialised and still current
        If Not _cfg.IsScreenTabFilterRefreshInProgress AndAlso Not _cfg.TabFilterEventTally.HasEvents Then

            ' Invalid filters clear the grid and set its dependency permission to Invisible; only
            ' a reload below sets it back to Enabled.
            If _cfg.DataBinder.TaxReturn_WinScreenTabFilters_IsValid Then
                If Not _cfg.Fields.TaxReturn_WinScreenGrid.IsInitialised Then _cfg.Fields.TaxReturn_WinScreenGrid.Initialise()
                If Not _cfg.IsInitialised OrElse _cfg.Fields.TaxReturn_WinScreenGrid.IsDirty OrElse Not TaxReturn_WinScreenGrid_DATA.IsValid Then
                    _cfg.DataBinder.Refresh_TaxReturn_WinScreenGrid()
                    _cfg.Fields.TaxReturn_WinScreenGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                End If
            Else
                _cfg.Fields.TaxReturn_WinScreenGrid.Clear()
                _cfg.Fields.TaxReturn_WinScreenGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            End If

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Resets the grid and OverrideProjectComplexityID column permissions before applying state, so
    ''' a Disabled set while the return was complete does not carry over once it no longer is.
    ''' </summary>
    Public Sub RefreshState_TaxReturnComplexityGrid()
        Try
            Dim f As Fields = _cfg.Fields
            Dim s As State = GetState()

            ' Grid
            f.TaxReturnComplexityGrid.ControlPermissions.ResetState
            ' Columns
            Fields.TaxReturnComplexityGrid_Columns.OverrideProjectComplexityID.ControlPermissions.ResetState
            ' For example, a complete status disables both the grid and the override column; any
            ' other status leaves both at their reset state.
            If s.TaxReturnStatusID_IsComplete Then
                f.TaxReturnComplexityGrid.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If

            ' Grid Columns
            If s.TaxReturnStatusID_IsComplete Then
                ' The column's permission is set through the shared
                ' Fields.TaxReturnComplexityGrid_Columns member rather than through the local f.
                Fields.TaxReturnComplexityGrid_Columns.OverrideProjectComplexityID.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If
            ' Set the final column permission type after applying column state
            Fields.TaxReturnComplexityGrid_Columns.OverrideProjectComplexityID.ControlPermissions.ApplyPermissionType()

            f = Nothing
        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            ' Errors are handled as in KeyDown: they are recorded on _cfg, and the Finally raises
            ' the critical error whenever IsAbortAndClose is set.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    Public Sub TaxReturnComplexityGrid_GridChanged(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

        ' A row passed in gets its COLUMN_ISVALID cell set from
        ' TaxReturnComplexityGrid_RowIsValid; when row is Nothing this is skipped, but the
        ' permission refresh below still runs, tagged as a grid interaction with the grid's name.
        If row IsNot Nothing Then row.Value(TELRAREL.Main.Screens.TaxReturn.Details.Fields.TaxReturnComplexityGrid_Columns.COLUMN_ISVALID) = TaxReturnComplexityGrid_RowIsValid(row)

        ' Permissions
        TaxReturnComplexity_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Grid, _cfg.Fields.TaxReturnComplexityGrid.Name)

    End Sub

End Class
End Namespace
