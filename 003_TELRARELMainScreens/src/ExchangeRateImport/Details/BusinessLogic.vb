' Runs the exchange-rate import details screen. It handles the buttons that commit, cancel or
' inspect an import, reloads the valid and invalid import grids, and shows or hides controls based
' on the current import data. Every member reads and writes through the shared Configuration held
' in _cfg, which supplies the fields, custom-method hooks, data binder and abort flag. Commit and
' cancel first ask a custom pre-navigation hook and open the exchange-rate list only if it
' succeeds. RefreshState turns the field flags into a State, resets each affected control's
' permissions, marks some as hidden and then applies them all.
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Common
Imports System.Diagnostics.Contracts
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports System.IO
Imports TELRAREL.Common.DAL.Framework
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.Reporting.Structures
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces

Namespace ExchangeRateImport.Details

    Public Class BusinessLogic

        ''' <summary>
        ''' Configuration shared with the screen. Every handler reaches fields, custom methods, the
        ''' data binder and the abort-and-close flag through this object.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Holds the State last built by RefreshState. CurrentState returns this cached value and
        ''' does not recompute it.
        ''' </summary>
        Private _currentState As State

        'Constructor
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' Switching tabs refreshes the whole configuration rather than only the grid on the new
        ''' tab.
        ''' </summary>
        Friend Sub TabChanged(sender As Object, e As System.EventArgs)
            _cfg.Refresh()
        End Sub

        Public Sub COMMITIMPORTBUTTON_Click(sender As System.Object, e As System.EventArgs)
            Dim f As Fields = _cfg.Fields
            Try
                ' The pre-navigation hook can veto navigation. Its result is stored on _cfg so
                ' other code can read it after this handler returns.
                _cfg.CustomMethodResult = _cfg.CustomMethods.CommitImportButton_PreNav(sender, e)
                If Not _cfg.CustomMethodResult.Success Then
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                    Exit Sub
                End If
            Catch ex As Exception
                ' If the hook throws, the exception is logged under this handler's name and
                ' navigation is abandoned without showing the user a message.
                MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ExchangeRateImport\ExchangeRateImport.Details\BusinessLogic.vb", "COMMITIMPORTBUTTON_Click")
                Exit Sub
            End Try
            ' After a commit, the list screen opens filtered to rates last updated from
            ' RENNONOR.SysDate onward.
            Dim sp As ISpawnParameters = New TELRAREL.Main.Screens.ExchangeRate.List.SpawnParameters() With {.LastUpdatedDateFrom = RENNONOR.SysDate}
            App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.ExchangeRate.List.Configuration), sp)
        End Sub

        Public Sub CANCELIMPORTBUTTON_Click(sender As System.Object, e As System.EventArgs)
            Dim f As Fields = _cfg.Fields
            Try
                ' Same veto pattern as commit. On success, the list opens with default spawn
                ' parameters and no date filter.
                _cfg.CustomMethodResult = _cfg.CustomMethods.CancelImportButton_PreNav(sender, e)
                If Not _cfg.CustomMethodResult.Success Then
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                    Exit Sub
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ExchangeRateImport\ExchangeRateImport.Details\BusinessLogic.vb", "CANCELIMPORTBUTTON_Click")
                Exit Sub
            End Try
            Dim sp As ISpawnParameters = New TELRAREL.Main.Screens.ExchangeRate.List.SpawnParameters()
            App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.ExchangeRate.List.Configuration), sp)
        End Sub

        Public Sub VIEWEXCHANGERATEDATEBUTTON_Click(sender As System.Object, e As System.EventArgs)
            Dim f As Fields = _cfg.Fields
            ' Opens the list directly, without calling any custom hook.
            Dim sp As ISpawnParameters = New TELRAREL.Main.Screens.ExchangeRate.List.SpawnParameters()
            App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.ExchangeRate.List.Configuration), sp)
        End Sub

        Public Sub DiscardInvalidRowsButton_Click(sender As System.Object, e As System.EventArgs)
            Dim f As Fields = _cfg.Fields
            ' Runs the confirmation, delete and refresh sequence through the configuration's
            ' BusinessLogic. The Boolean result is not used here.
            _cfg.BusinessLogic.ExchangeRateImport_DeleteInvalid()
        End Sub

        Public Sub ExportExchangeRateDate_InvalidImportButton_Click(sender As System.Object, e As System.EventArgs)
            Dim f As Fields = _cfg.Fields
            Try
                ' Builds the invalid-import Excel report and opens it. A False return from
                ' OpenAsExcel shows the helper's own error text instead of throwing.
                Dim r As IReport = New TELRAREL.Common.Reports.ExchangeRate_InvalidImport.Excel.Report()
                Dim rh As New ReportHelper(r)
                If Not rh.OpenAsExcel() Then
                    MessageBoxHelper.ShowOK(rh.ErrorMessage)
                End If
            Catch ex As CacheItemException
                MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ExchangeRateImport\ExchangeRateImport.Details\BusinessLogic.vb", "ExportExchangeRateDate_InvalidImportButton_Click")
                MessageBoxHelper.ShowOK(ex.UserErrorMessage)
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ExchangeRateImport\ExchangeRateImport.Details\BusinessLogic.vb", "ExportExchangeRateDate_InvalidImportButton_Click")
                MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbCrLf}{vbCrLf}{ex.Message}")
            End Try
        End Sub

        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

            Try
                Dim f As Fields = _cfg.Fields
                ' F11 and Alt+C both return without doing anything. The Finally block still checks
                ' the abort flag on each key press.
                If e.KeyCode = Global.System.Windows.Forms.Keys.F11 Then
                    'Export to Excel button click
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Global.System.Windows.Forms.Keys.C Then
                    'Clone Action keyboard short cut.
                    Exit Sub
                End If
            Catch ex As ScreenDataException
                ' Screen data errors pass their parameter text and user message along, so the
                ' critical-error screen can show them.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub
            Finally
                ' This runs on every exit path, including normal ones. The screen is closed only
                ' if something set the abort flag.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub RefreshGrids_ExchangeRate_ValidImportTab(sender As System.Object, e As System.EventArgs)
            ' The grid is initialised lazily the first time its tab needs it.
            If Not _cfg.Fields.ExchangeRate_ValidImportGrid.IsInitialised Then
                _cfg.Fields.ExchangeRate_ValidImportGrid.Initialise()
            End If
            ' Data is reloaded only when the screen is not yet initialised, the grid is dirty, or
            ' the grid's data object reports itself invalid. Otherwise the current rows are kept.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.ExchangeRate_ValidImportGrid.IsDirty OrElse Not ExchangeRate_ValidImportGrid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_ExchangeRate_ValidImportGrid()
                ' Once data has been loaded, the grid's dependency permission is raised to
                ' Execute.
                _cfg.Fields.ExchangeRate_ValidImportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Execute
            End If
        End Sub

        ''' <summary>
        ''' Mirrors the valid-import refresh, but for the invalid-import grid and its own data
        ''' object.
        ''' </summary>
        Public Sub RefreshGrids_ExchangeRate_InvalidImportTab(sender As System.Object, e As System.EventArgs)
            If Not _cfg.Fields.ExchangeRate_InvalidImportGrid.IsInitialised Then
                _cfg.Fields.ExchangeRate_InvalidImportGrid.Initialise()
            End If
            If Not _cfg.IsInitialised OrElse _cfg.Fields.ExchangeRate_InvalidImportGrid.IsDirty OrElse Not ExchangeRate_InvalidImportGrid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_ExchangeRate_InvalidImportGrid()
                _cfg.Fields.ExchangeRate_InvalidImportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Execute
            End If
        End Sub

        Public Sub ExchangeRate_InvalidImportGrid_ButtonClick(sender As System.Object, buttonName As String, row As GridRow)
            Dim f As Fields = _cfg.Fields
            ' Only the view-error-message column is handled. Clicks on any other button name fall
            ' through with no effect.
            Select Case buttonName
                Case Fields.ExchangeRate_InvalidImportGrid_Columns.ViewErrorMessageButton.Name
                    Try
                        ' Unlike the pre-navigation hooks, the hook's message is shown whether or
                        ' not the result reports success.
                        _cfg.CustomMethodResult = _cfg.CustomMethods.ExchangeRate_InvalidImportGrid_ViewErrorMessageButton_Click(sender, row)
                        If _cfg.CustomMethodResult.HasMessage Then
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    Catch ex As Exception
                        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ExchangeRateImport\ExchangeRateImport.Details\BusinessLogic.vb", "ExchangeRate_InvalidImportGrid_ButtonClick")
                        MessageBoxHelper.ShowOK($"An error occurred while performing the button action:{vbCrLf}{vbCrLf}{ex.Message}")
                        Exit Sub
                    End Try
            End Select
        End Sub

        Friend Sub ExchangeRate_InvalidImportGrid_RowDoubleClick(sender As Object, row As GridRow)
            Dim f As Fields = _cfg.Fields
            ' A double-click acts as the view-error button when the button has Execute permission.
            ' With Navigate permission it does so only when the button is neither a data action
            ' nor modal.
            If Fields.ExchangeRate_InvalidImportGrid_Columns.ViewErrorMessageButton.ControlPermissions.CurrentPermissionType = PermissionType.Execute OrElse
               (Fields.ExchangeRate_InvalidImportGrid_Columns.ViewErrorMessageButton.ControlPermissions.CurrentPermissionType = PermissionType.Navigate AndAlso Not Fields.ExchangeRate_InvalidImportGrid_Columns.ViewErrorMessageButton.IsDataAction AndAlso
                Not Fields.ExchangeRate_InvalidImportGrid_Columns.ViewErrorMessageButton.ControlPermissions.IsModal) Then
                ExchangeRate_InvalidImportGrid_ButtonClick(sender, Fields.ExchangeRate_InvalidImportGrid_Columns.ViewErrorMessageButton.Name, row)
            End If

        End Sub

        ''' <summary>
        ''' Each flag is tested with ExactMatch. The fourth flag is True when HasValidImport is
        ''' exactly False or HasInvalidImport is exactly True. For example, valid True and invalid
        ''' True gives a fourth flag of True.
        ''' </summary>
        Protected Function GetState() As State
            Dim f As Fields = _cfg.Fields
            Return New State(ExactMatch(f.HasExchangeRateImport, False), ExactMatch(f.HasInvalidImport, False), ExactMatch(f.HasValidImport, False), ExactMatch(f.HasValidImport, False) OrElse ExactMatch(f.HasInvalidImport, True))
        End Function

        Public Sub RefreshState()
            Try
                Dim f As Fields = _cfg.Fields
                ' The state is recomputed before any permissions change, so every rule below sees
                ' the same snapshot of the fields.
                _currentState = GetState()

                'Reset all permission states
                f.ExchangeRate_ValidImportTab.ControlPermissions.ResetState()
                f.ExchangeRate_InvalidImportTab.ControlPermissions.ResetState()
                If f.Tabs.SelectedTab = f.ExchangeRate_InvalidImportTab.Name Then
                    f.ExchangeRate_InvalidImportTab.ControlPermissions.ResetState()
                End If
                f.CommitImportButton.ControlPermissions.ResetState()
                f.CancelImportButton.ControlPermissions.ResetState()
                f.DiscardInvalidRowsButton.ControlPermissions.ResetState()
                f.ExportExchangeRateDate_InvalidImportButton.ControlPermissions.ResetState()

                If _currentState.HasNoInvalidImport() Then
                    f.ExchangeRate_InvalidImportTab.ControlPermissions.StatePermissionType = PermissionType.Hide
                    ' If the invalid tab is being hidden while it is selected, the screen switches
                    ' to the default tab so a hidden page is not left showing.
                    If f.Tabs.SelectedTab = f.ExchangeRate_InvalidImportTab.Name Then
                        f.Tabs.SelectDefaultTab()
                    End If
                End If

                ' Commit is hidden whenever there is no valid import or any invalid import exists.
                ' Commit therefore needs only valid rows to be present.
                If _currentState.HasNoValidImportOrInvalidImport() Then
                    f.CommitImportButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                End If

                If _currentState.HasNoExchangeRateImport Then
                    f.CancelImportButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                End If

                ' Discard is hidden if either the invalid or the valid rows are absent. It stays
                ' visible only when both kinds are present.
                If _currentState.HasNoInvalidImport Then
                    f.DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                End If

                If _currentState.HasNoValidImport Then
                    f.DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                End If

                If _currentState.HasNoInvalidImport Then
                    f.ExportExchangeRateDate_InvalidImportButton.ControlPermissions.StatePermissionType = PermissionType.Hide
                End If

                ' Apply all permission states
                f.CommitImportButton.ControlPermissions.ApplyPermissionType()
                f.CancelImportButton.ControlPermissions.ApplyPermissionType()
                f.DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
                f.ExportExchangeRateDate_InvalidImportButton.ControlPermissions.ApplyPermissionType()
                f.ExchangeRate_ValidImportTab.ControlPermissions.ApplyPermissionType()
                f.ExchangeRate_InvalidImportTab.ControlPermissions.ApplyPermissionType()
                If f.Tabs.SelectedTab = f.ExchangeRate_InvalidImportTab.Name Then
                    f.ExchangeRate_InvalidImportTab.ControlPermissions.ApplyPermissionType()
                End If


            Catch ex As ScreenDataException
                ' Errors set the abort flag, and the Finally block then hands the screen to
                ' ScreenCriticalError.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Friend Function ExchangeRateImport_DeleteInvalid() As Boolean
            Dim f As Fields = _cfg.Fields
            'Get confirmation to discard invalid rows
            Dim q As String = $"Are you sure you want to discard all invalid row(s)?{vbCrLf & vbCrLf}" & "You will not be able to add these invalid rows to the Annual Exchange Rates after discarding them. Alternatively you could cancel the import, correct the Excel file and try importing again."
            ' The user must confirm before anything is deleted. Answering No returns before the
            ' data layer is called.
            If _
                    Not String.IsNullOrEmpty(q) AndAlso
                    MessageBoxHelper.ShowYesNo(q) = Windows.Forms.DialogResult.No Then
                ExchangeRateImport_DeleteInvalid = False 'No doesn't return True even though this is technically correct, so as not to confuse callers...
                Exit Function
            End If
            Dim result As ProcResult
            Dim success As Boolean = True
            ' The database call deletes the invalid import rows. Its ProcResult reports success
            ' and carries any user-facing error.
            result = RENNONOR.DataLayer.ExchangeRateImport_DeleteInvalid.Execute()
            If Not result.Success Then
                success = False
                ' Validation failures are only shown to the user. All other failures are also
                ' logged as screen proc errors.
                If result.IsNotValidation Then
                    MainForm.LogScreenProcResultError(result)
                End If
                MessageBoxHelper.ShowOK(result.UserErrorMessage())
            End If
            ' The configuration is refreshed whether or not the delete succeeded, so the grids and
            ' button states reflect whatever the database now holds.
            _cfg.Refresh()
            ExchangeRateImport_DeleteInvalid = success
        End Function

    End Class

End Namespace
