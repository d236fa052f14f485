' Handles the user actions of the exchange-rate import details screen: the commit, cancel, view
' and discard buttons, the invalid-row report export, per-tab grid refreshes and the row button
' column. Commit and cancel hand their confirmation and data work to the CustomMethods
' pre-navigation functions, and they open the exchange rate date list screen only when those
' succeed. RefreshState turns the import flags held in the shared Fields into a State and uses it
' to hide tabs and buttons. It resets permissions, then overrides some, then reapplies them, so
' that order must be kept. Errors during key handling or state refresh mark the screen for abort
' and raise a critical screen error.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers.GeneralHelpers

Namespace ExchangeRateDateImport.Details

Public Class BusinessLogic
    ''' <summary>
    ''' Shared screen configuration that gives access to the Fields, the data binder, the custom
    ''' methods and the refresh and abort routines used throughout this class.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    
    ''' <summary>
    ''' Exposes the State stored by the most recent RefreshState call.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property
    
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub
    
    ''' <summary>
    ''' Switching tabs reloads through the configuration's Refresh rather than acting on the newly
    ''' selected tab directly.
    ''' </summary>
    Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
        _cfg.Refresh()
    End Sub

#Region "Buttons"
    ''' <summary>
    ''' Commit runs the custom pre-navigation step, which asks for confirmation, commits and deletes
    ''' the import and closes this screen. Only a successful result reaches the OpenScreen call that
    ''' shows the exchange rate date list.
    ''' </summary>
    Public Sub COMMITIMPORTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            Try
                _cfg.CustomMethodResult = _cfg.CustomMethods.CommitImportButton_PreNav(sender, e)
                ' A result whose Success is false stops here without navigating, and a message box
                ' appears only when that result carries a user message.
                If Not _cfg.CustomMethodResult.Success Then
                    If _cfg.CustomMethodResult.HasMessage Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                    Return
                End If
                
            Catch ex As Exception
                ' Exceptions from the custom step are logged and navigation is skipped, with no
                ' message shown to the user.
                MainForm.LogCustomMethodException(ex)
                Return
            End Try

            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.ExchangeRateDate.List.Configuration), New TELRAREL.Main.Screens.ExchangeRateDate.List.SpawnParameters(), False)
        End With
    End Sub
    
    ''' <summary>
    ''' Follows the same flow as commit, but the pre-navigation step only deletes the pending import
    ''' before closing this screen.
    ''' </summary>
    Public Sub CANCELIMPORTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            Try
                _cfg.CustomMethodResult = _cfg.CustomMethods.CancelImportButton_PreNav(sender, e)
                If Not _cfg.CustomMethodResult.Success Then
                    If _cfg.CustomMethodResult.HasMessage Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                    Return
                End If
                
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                Return
            End Try

            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.ExchangeRateDate.List.Configuration), New TELRAREL.Main.Screens.ExchangeRateDate.List.SpawnParameters(), False)
        End With
    End Sub
    
    ''' <summary>
    ''' Opens the list screen directly, with no confirmation and no change to the pending import.
    ''' </summary>
    Public Sub VIEWEXCHANGERATEDATEBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.ExchangeRateDate.List.Configuration), New TELRAREL.Main.Screens.ExchangeRateDate.List.SpawnParameters(), False)
        End With
    End Sub
    
    Public Sub DiscardInvalidRowsButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Goes through the configuration's BusinessLogic instance, and the Boolean result of
            ' the discard is ignored here.
            _cfg.BusinessLogic.ExchangeRateDateImport_DeleteInvalid()
        End With
    End Sub
#End Region 

#Region "Reports"
    Public Sub ExportExchangeRateDate_InvalidImportButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            'NOTE:  For "Simple" reports click this button again and the code will be regenerated

            Try
                'Create the ReportHelper and launch the report
                Dim reportHelper As New RalnoRo.Reporting.Helpers.ReportHelper(New TELRAREL.Common.Reports.ExchangeRateDate_InvalidImport.Excel.Report())
                ' A False return is handled by showing the helper's ErrorMessage, while thrown
                ' exceptions are handled by the catches below.
                If Not reportHelper.OpenAsExcel() Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
                End If

            Catch cre As TELRAREL.Common.Structures.CacheItemException
                ' Cache failures carry their own user-facing text, which is shown as it is after
                ' logging.
                MainForm.LogCustomMethodException(cre)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(cre.UserErrorMessage)
                Return
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                ' Produces "An error occurred while exporting the report:" followed by a blank
                ' line and the exception message, because {0} is a newline inserted twice.
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("{1} exporting the report:{0}{0}{2}", vbNewLine, "An error occurred while", ex.Message))
                Return
            End Try
        End With
    End Sub
#End Region 'Reports

#Region "Keys"
    ''' <summary>
    ''' Both recognised shortcuts, F11 and Alt+C, return early without further action, and any other
    ''' key falls through untouched. The Finally block escalates to a critical screen error whenever
    ''' an abort was flagged, including by the catches below.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
        Try
            With _cfg
                If e.KeyCode = Keys.F11 Then 'Details Control
                    Return
                End If
                If e.Alt And e.KeyCode = Keys.C Then 'Set Focus To Criteria
                    Return
                End If
            End With

        Catch cse As TELRAREL.Common.Structures.ScreenDataException
            ' Screen data exceptions pass their message, parameter text and user message to the
            ' abort, whereas other exceptions pass only the exception.
            _cfg.SetAbortAndClose(cse, cse.Message, cse.ParameterText, cse.UserErrorMessage)
            Return

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region 'Keys

#Region "Refresh Grids"
    ''' <summary>
    ''' Builds the grid on first use, then reloads its data only when the screen is not yet
    ''' initialised, the grid is dirty or its cached data is no longer valid; otherwise the rows
    ''' already loaded are kept.
    ''' </summary>
    Public Sub RefreshGrids_ExchangeRateDate_ValidImportTab(ByVal sender As Object, ByVal e As EventArgs)
        If Not _cfg.Fields.ExchangeRateDate_ValidImportGrid.IsInitialised Then
            _cfg.Fields.ExchangeRateDate_ValidImportGrid.Initialise()
        End If

        If Not _cfg.IsInitialised OrElse _cfg.Fields.ExchangeRateDate_ValidImportGrid.IsDirty OrElse
           Not ExchangeRateDate_ValidImportGrid_DATA.IsValid() Then
            _cfg.DataBinder.Refresh_ExchangeRateDate_ValidImportGrid()
            ' After each reload the dependency permission is set to AllowModify, and it is left
            ' untouched when the data is reused.
            _cfg.Fields.ExchangeRateDate_ValidImportGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowModify
        End If
    End Sub

    ''' <summary>
    ''' Applies the same initialise-then-conditionally-reload rule as the valid tab, this time to
    ''' the invalid rows grid.
    ''' </summary>
    Public Sub RefreshGrids_ExchangeRateDate_InvalidImportTab(ByVal sender As Object, ByVal e As EventArgs)
        If Not _cfg.Fields.ExchangeRateDate_InvalidImportGrid.IsInitialised Then
            _cfg.Fields.ExchangeRateDate_InvalidImportGrid.Initialise()
        End If

        If Not _cfg.IsInitialised OrElse _cfg.Fields.ExchangeRateDate_InvalidImportGrid.IsDirty OrElse
           Not ExchangeRateDate_InvalidImportGrid_DATA.IsValid() Then
            _cfg.DataBinder.Refresh_ExchangeRateDate_InvalidImportGrid()
            _cfg.Fields.ExchangeRateDate_InvalidImportGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowModify
        End If
    End Sub

#End Region 'Refresh Grids

#Region "Data Badge Column Events"

#End Region 'Data Badge Column Events

#Region "Button Column Events"
    ''' <summary>
    ''' Dispatches grid button clicks by name; only the view error message button is handled, and
    ''' any other name does nothing. Errors from the custom handler are logged and shown with the
    ''' same "An error occurred while" wording as the report export.
    ''' </summary>
    Public Sub ExchangeRateDate_InvalidImportGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case "EXCHANGERATEDATE_INVALIDIMPORTGRID_VIEWERRORMESSAGEBUTTON"
                    Try
                        _cfg.CustomMethodResult = _cfg.CustomMethods.ExchangeRateDate_InvalidImportGrid_ViewErrorMessageButton_Click(sender, row)
                        ' The result's Success is not checked here; only its message, if any, is
                        ' displayed.
                        If _cfg.CustomMethodResult.HasMessage Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                        
                    Catch ex As Exception
                        MainForm.LogCustomMethodException(ex)
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("{1} performing the button action:{0}{0}{2}", vbNewLine, "An error occurred while", ex.Message))
                        Return
                    End Try
            End Select
        End With
    End Sub
    
    ''' <summary>
    ''' Double-clicking a row acts as a click on the view error message button when that column
    ''' allows modification, or when it allows reading and the button is neither a data action nor
    ''' modal. With any other permission the double-click is ignored.
    ''' </summary>
    Friend Sub ExchangeRateDate_InvalidImportGrid_RowDoubleClick(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
        With _cfg.Fields
            'Check if the column being double-clicked HAS permissions
            'If it DOESN'T, don't perform any button click event
            If Fields.ExchangeRateDate_InvalidImportGrid_Columns.ViewErrorMessageButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowModify Then
                'User has full permissions
                'Simulate a call directly to the VIEWERRORMESSAGEBUTTON button click event
                ExchangeRateDate_InvalidImportGrid_ButtonClick(sender, "EXCHANGERATEDATE_INVALIDIMPORTGRID_VIEWERRORMESSAGEBUTTON", row)

            ElseIf Fields.ExchangeRateDate_InvalidImportGrid_Columns.ViewErrorMessageButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowRead AndAlso
                   Not Fields.ExchangeRateDate_InvalidImportGrid_Columns.ViewErrorMessageButton.IsDataAction AndAlso
                   Not Fields.ExchangeRateDate_InvalidImportGrid_Columns.ViewErrorMessageButton.ControlPermissions.IsModal Then
                'The user has READ permissions but the button is not modal and NOT a data action
                'Simulate a call directly to the VIEWERRORMESSAGEBUTTON button click event
                ExchangeRateDate_InvalidImportGrid_ButtonClick(sender, "EXCHANGERATEDATE_INVALIDIMPORTGRID_VIEWERRORMESSAGEBUTTON", row)

            End If
        End With
    End Sub
#End Region 'Button Column Events

#Region "Get State"
    ''' <summary>
    ''' Builds a State from the three import flags that CustomMethods.RefreshUnboundControls stores
    ''' in the Fields. Each flag goes through ExactMatch against False, and the fourth argument
    ''' combines the valid flag checked against False with the invalid flag checked against True.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State( _
                ExactMatch(.HasExchangeRateDateImport, False) _
                , ExactMatch(.HasInvalidImport, False) _
                , ExactMatch(.HasValidImport, False) _
                , (ExactMatch(.HasValidImport, False) OrElse ExactMatch(.HasInvalidImport, True))
            )
        End With
    End Function
#End Region 'Get State

#Region "Refresh State"
    Private _currentState As State

    ''' <summary>
    ''' Recomputes the State and rebuilds tab and button visibility in three phases: reset
    ''' permissions to their defaults, set AllowHidden where the state requires it, then apply.
    ''' Resetting first matters, because an AllowHidden left from an earlier refresh would otherwise
    ''' keep a control hidden after its rows come back.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                'Get the new State
                _currentState = GetState()

                'Reset permissions back to their default state
                .ExchangeRateDate_ValidImportTab.ControlPermissions.ResetState()
                .ExchangeRateDate_InvalidImportTab.ControlPermissions.ResetState()

                'Only set the SelectedTab permission if it equals the tab being Reset
                If .Tabs.SelectedTab = .ExchangeRateDate_InvalidImportTab.Name Then
                    .ExchangeRateDate_InvalidImportTab.ControlPermissions.ResetState()
                End If
                .CommitImportButton.ControlPermissions.ResetState()
                .CancelImportButton.ControlPermissions.ResetState()
                .DiscardInvalidRowsButton.ControlPermissions.ResetState()
                .ExportExchangeRateDate_InvalidImportButton.ControlPermissions.ResetState()

                'Set any ContainerState specific permissions
                If _currentState.HasNoInvalidImport Then
                    ' With no invalid rows the invalid tab is hidden. If that tab was selected,
                    ' the default tab is chosen before permissions are applied, so the selection
                    ' does not rest on a hidden tab.
                    .ExchangeRateDate_InvalidImportTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.AllowHidden
                    'Since the Tab has no data, change the SelectedTab to Default when the Tab's permissions are HIDDEN
                    If .Tabs.SelectedTab = .ExchangeRateDate_InvalidImportTab.Name Then
                        .Tabs.SelectDefaultTab(False)
                    End If
                End If

                'Set any ControlState specific permissions
                If _currentState.HasNoValidImportOrInvalidImport Then
                    .CommitImportButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.AllowHidden
                End If
                ' Cancel stays available as long as any import exists, whether or not its rows are
                ' valid.
                If _currentState.HasNoExchangeRateDateImport Then
                    .CancelImportButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.AllowHidden
                End If
                ' The discard button is hidden by either this check or the next one, so it stays
                ' visible only when the import has both invalid and valid rows.
                If _currentState.HasNoInvalidImport Then
                    .DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.AllowHidden
                End If
                If _currentState.HasNoValidImport Then
                    .DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.AllowHidden
                End If
                If _currentState.HasNoInvalidImport Then
                    .ExportExchangeRateDate_InvalidImportButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.AllowHidden
                End If

                'Reapply permissions
                .CommitImportButton.ControlPermissions.ApplyPermissionType()
                .CancelImportButton.ControlPermissions.ApplyPermissionType()
                .DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
                .ExportExchangeRateDate_InvalidImportButton.ControlPermissions.ApplyPermissionType()

                'Refresh all permissions for Tabs and Grid.
                .ExchangeRateDate_ValidImportTab.ControlPermissions.ApplyPermissionType()
                .ExchangeRateDate_InvalidImportTab.ControlPermissions.ApplyPermissionType()

                'Only apply the SelectedTab permission when it is currently selected
                If .Tabs.SelectedTab = .ExchangeRateDate_InvalidImportTab.Name Then
                    .ExchangeRateDate_InvalidImportTab.ControlPermissions.ApplyPermissionType()
                End If

            End With

        Catch cse As TELRAREL.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(cse, cse.Message, cse.ParameterText, cse.UserErrorMessage)
            Return

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            ' As in KeyDown, any abort flagged during the refresh is escalated once the Try has
            ' finished.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region 'Refresh State
    
#Region "Business Logic Methods"

#Region "Business Logic Methods"

    ''' <summary>
    ''' Asks for confirmation, deletes the invalid import rows through the data layer and refreshes
    ''' the screen. It returns False when the user answers No, in which case nothing is deleted or
    ''' refreshed, and also when the delete fails.
    ''' </summary>
    Friend Function ExchangeRateDateImport_DeleteInvalid() As Boolean
        With _cfg.Fields
            'Confirm with the user
            Dim cannotRollbackWarning As String = String.Format("Are you sure you want to discard all invalid row(s)?{0}You will not be able to add these invalid rows to the Daily Exchange Rates after discarding them. Alternatively you could cancel the import, correct the CSV file and try importing again.", vbNewLine & vbNewLine)
            If Not String.IsNullOrEmpty(cannotRollbackWarning) Then
                If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(cannotRollbackWarning, False) = System.Windows.Forms.DialogResult.No Then Return False
            End If

            Dim okay As Boolean = True
            Dim lp As DAL.Framework.ProcResult = TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateDateImport_DeleteInvalid.Execute()
            If Not lp.Success Then
                okay = False
                ' Validation failures are shown to the user but not logged, while any other
                ' failure is both logged and shown.
                If lp.IsNotValidation Then MainForm.LogScreenProcResultError(lp)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(lp.UserErrorMessage())
            End If

            ' The refresh runs whether or not the delete succeeded, so the screen is reloaded even
            ' after a failed delete.
            _cfg.Refresh()

            Return okay
        End With

    End Function

#End Region 'Business Logic Methods
    
#End Region 'Business Logic Methods
   
End Class

End Namespace
