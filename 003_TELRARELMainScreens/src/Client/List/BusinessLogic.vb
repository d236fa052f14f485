' Drives the client list screen. It turns buttons, keyboard shortcuts, grid row actions and filter
' edits into screen openings, report exports, data-layer calls and refreshes. All shared state
' sits in the Configuration passed to the constructor, whose Fields, DataBinder and flags every
' handler reads and writes, plus the cached grid data in Grid_DATA.CacheItem, which filter changes
' and the filter buttons discard. Filter edits validate the filters, drop the cache, hide the
' results and then call RefreshState, which builds a State from the cache and uses it to enable or
' disable the export button. Guarded handlers route failures to SetAbortAndClose, and their
' Finally blocks raise ScreenCriticalError once the configuration is flagged to abort.
Imports RalnoRo.Reporting.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Helpers

Namespace Client.List
    ''' <summary>
    ''' Holds no data of its own beyond the configuration reference and the last State computed by
    ''' RefreshState, so every decision reads the live control values and flags held by _cfg.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Holds the value from the most recent RefreshState call and is replaced whole each time;
        ''' before the first call it is the type's default.
        ''' </summary>
        Private _currentState As State

        ''' <summary>
        ''' Lets other code read the last computed state without recomputing it; it can lag behind
        ''' the cache until RefreshState runs again.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region " Button Events "

        Public Sub ADDCLIENTBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Left with no ClientID set, unlike the grid's edit action, which fills ClientID
                ' from the clicked row before opening the same details screen.
                Dim spawnScreenParams As New Details.SpawnParameters

                RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Details.Configuration), spawnScreenParams, False)
            End With
        End Sub

        Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try
                    ' Built from the filter controls' current values rather than from the rows in
                    ' the grid; because any filter edit clears the cache and RefreshState then
                    ' disables this button, the values normally match the last applied filter.
                    Dim reportHelper As New ReportHelper(New Common.Reports.Client.Excel.Report(.DBSearchTextFilterTextBox.Value, .OfficeIDFilterComboBox.SelectedValue, .AffiliationIDFilterComboBox.SelectedValue, .TaxContactUIDFilterComboBox.SelectedValue, .AdminUIDFilterComboBox.SelectedValue, .SalespersonUIDFilterComboBox.SelectedValue, .IsActiveFilterCheckBox.IsChecked))
                    ' OpenAsExcel reports failure through its return value and ErrorMessage
                    ' instead of throwing, so failure is handled both here and in the catches
                    ' below.
                    If Not reportHelper.OpenAsExcel() Then
                        MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
                    End If
                Catch ex As CacheItemException
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                    Exit Sub
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbCrLf}{vbCrLf}{ex.Message}")
                    Exit Sub
                End Try
            End With
        End Sub

#End Region

#Region " BaseScreen Events "

        ''' <summary>
        ''' Handles screen-level shortcuts; each recognised key ends the method with Exit Sub, so at
        ''' most one action runs per key press.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    ' F11 and Alt+C are swallowed here with no action, so nothing further in this
                    ' method handles them.
                    If e.KeyCode = Keys.F11 Then Exit Sub
                    ' The comparison binds tighter than And, so this reads as e.Alt And (e.KeyCode
                    ' = Keys.C), with both sides always evaluated.
                    If e.Alt And e.KeyCode = Keys.C Then
                        Exit Sub
                    End If
                    If e.KeyCode = Keys.F4 Then
                        ' A zero width on the expanded filter panel column means the panel is
                        ' collapsed. In that case F4 highlights the expand button; any other width
                        ' highlights collapse. Example: width 0 leads to
                        ' FilterPanelExpandButton.Highlight().
                        If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    End If

                    If e.Alt And e.KeyCode = Keys.F Then
                        ' Alt+F acts only when the filter button's current permission is Enabled,
                        ' so the shortcut cannot bypass the button once the filters have been
                        ' found invalid and it is disabled.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            ' Called through _cfg.BusinessLogic with Nothing for sender and
                            ' arguments; FilterButton_Click reads neither.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                    If e.Alt And e.KeyCode = Keys.L Then
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            ' Same gate as Alt+F; ClearFilterButton_Click likewise ignores both
                            ' arguments.
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Checked in Finally, so an abort flagged by either catch above, or already
                ' flagged before this call, ends in ScreenCriticalError.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region " Grid Tab Events & Functions "

        ''' <summary>
        ''' Runs when the grid tab is shown; it initialises the grid control once and then reloads
        ''' only when needed.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            ' Reloads when the configuration has not finished initialising, the grid is marked
            ' dirty, or the cached grid data is not valid. Otherwise the existing rows are kept,
            ' so switching back to the tab does not requery.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                ' Set only after a refresh; when no refresh happens, this dependency permission
                ' keeps whatever value it already had.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            End If
        End Sub

        ''' <summary>
        ''' Dispatches grid cell buttons by their name string; a name not listed falls through the
        ''' Select Case and does nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_EDITCLIENTBUTTON"
                        ' A row whose ClientID value is Nothing opens no screen rather than
                        ' spawning one without a client.
                        If row.Value(Fields.Grid_Columns.ClientID) Is Nothing Then
                            Exit Sub
                        End If
                        Dim spawnScreenParams As New Details.SpawnParameters With {.ClientID = row.Value(Fields.Grid_Columns.ClientID)}

                        RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Details.Configuration), spawnScreenParams, False)
                    ' The view actions below follow the edit pattern, passing the row's ClientID
                    ' into the spawn parameters of a different list screen.
                    Case "GRID_VIEWTAXRETURNBUTTON"
                        If row.Value(Fields.Grid_Columns.ClientID) Is Nothing Then
                            Exit Sub
                        End If
                        Dim spawnScreenParams As New TaxReturn.List.SpawnParameters With {.ClientID = row.Value(Fields.Grid_Columns.ClientID)}

                        RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(TaxReturn.List.Configuration), spawnScreenParams, False)
                    Case "GRID_VIEWPROJECTBUTTON"
                        If row.Value(Fields.Grid_Columns.ClientID) Is Nothing Then
                            Exit Sub
                        End If
                        Dim spawnScreenParams As New Project.List.SpawnParameters With {.ClientID = row.Value(Fields.Grid_Columns.ClientID)}

                        RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Project.List.Configuration), spawnScreenParams, False)
                    Case "GRID_VIEWLEGACYPROJECTBUTTON"
                        If row.Value(Fields.Grid_Columns.ClientID) Is Nothing Then
                            Exit Sub
                        End If
                        Dim spawnScreenParams As New LegacyProject.List.SpawnParameters With {.ClientID = row.Value(Fields.Grid_Columns.ClientID)}

                        RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(LegacyProject.List.Configuration), spawnScreenParams, False)
                    ' Account actions go through _cfg.BusinessLogic and key on the row's DBUserID,
                    ' not ClientID, and have no Nothing guard here; each asks for confirmation
                    ' before calling the data layer.
                    Case "GRID_EMAILVERIFYREQUESTBUTTON"
                        _cfg.BusinessLogic.EmailVerifyRequest(row)
                    Case "GRID_DBUSER_ISVERIFIEDBUTTON"
                        _cfg.BusinessLogic.DBUser_Verified(row)
                    Case "GRID_RESETPASSWORDBUTTON"
                        _cfg.BusinessLogic.ResetPassword(row)
                    Case "GRID_RESENDTWOFACTORSETUPEMAILBUTTON"
                        _cfg.BusinessLogic.ResendTwoFactorSetupEmail(row)
                End Select
            End With
        End Sub

        ''' <summary>
        ''' Treats a double-click as the edit button only when that button is usable: its permission
        ''' is Enabled, or it is Highlighted while being neither a data action nor modal. Example:
        ''' Highlighted, IsDataAction False and IsModal False opens the editor; Highlighted with
        ''' IsModal True does nothing.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                If Fields.Grid_Columns.EditClientButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse
                  (Fields.Grid_Columns.EditClientButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Highlighted AndAlso Not Fields.Grid_Columns.EditClientButton.IsDataAction AndAlso
                    Not Fields.Grid_Columns.EditClientButton.ControlPermissions.IsModal) Then
                    Grid_ButtonClick(sender, "GRID_EDITCLIENTBUTTON", row)
                End If
            End With
        End Sub

#End Region

#Region " Filter Panel Events & Functions "

        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Dropping the cache first means no rows loaded under the previous filters are
                ' kept when the Refresh below runs.
                Grid_DATA.CacheItem = Nothing
                ' Marks the filters as applied; the filter change handlers reset this flag to
                ' False once the screen is initialised.
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' A fresh SpawnParameters replaces whatever the screen was opened with, before the
                ' filter controls themselves are reset.
                _cfg.SpawnParameters = New SpawnParameters
                .DBSearchTextFilterTextBox.Value = Nothing
                .OfficeIDFilterComboBox.SelectedValue = Nothing
                .AffiliationIDFilterComboBox.SelectedValue = Nothing
                .TaxContactUIDFilterComboBox.SelectedValue = Nothing
                .AdminUIDFilterComboBox.SelectedValue = Nothing
                .SalespersonUIDFilterComboBox.SelectedValue = Nothing
                ' The active filter resets to checked, not cleared, unlike every other filter in
                ' this method.
                .IsActiveFilterCheckBox.IsChecked = True
                ' Unlike FilterButton_Click, this leaves the filters marked as not applied before
                ' refreshing.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            ' Passes IsContentShowing to the main form, then moves focus with SelectNextControl
            ' starting from the content panel's first child; reading Controls(0) requires that
            ' panel to hold at least one control.
            RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)
        End Sub

        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            ' Mirrors the collapse handler: after the panel expands, focus goes to the first
            ' filter.
            RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' Each filter control's change handler below repeats this sequence, so a change made to
        ''' one should be made to all seven.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' On every change, valid filters enable the filter button and invalid ones
                    ' disable it, through its modal permission setting.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    ' Any filter change invalidates the loaded rows; GetState then reports no grid
                    ' data, so RefreshState disables export until the filter is applied again.
                    Grid_DATA.CacheItem = Nothing

                    ' Skipped before initialisation, so filter values set while the screen is
                    ' being built leave the content panel and the applied flag as they are.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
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
        ''' Same validate, drop cache, hide and refresh sequence as the search text handler,
        ''' triggered by the office filter.
        ''' </summary>
        Public Sub OfficeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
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
        ''' Same sequence, triggered by the affiliation filter.
        ''' </summary>
        Public Sub AffiliationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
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
        ''' Same sequence, triggered by the tax contact filter.
        ''' </summary>
        Public Sub TaxContactUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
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
        ''' Same sequence, triggered by the admin filter.
        ''' </summary>
        Public Sub AdminUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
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
        ''' Same sequence, triggered by the salesperson filter.
        ''' </summary>
        Public Sub SalespersonUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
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
        ''' Same sequence, triggered when the active checkbox toggles.
        ''' </summary>
        Public Sub IsActiveFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()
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

#End Region

#Region " Refresh & State Functions"

        ''' <summary>
        ''' Reduces the cache to one flag: True when there is no cache item or
        ''' GeneralHelpers.IsEmpty finds its Data empty. Example: after a filter change sets
        ''' CacheItem to Nothing, OrElse short-circuits and the flag is True without Data being
        ''' read.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
            End With
        End Function

        ''' <summary>
        ''' Recomputes the state, then rebuilds the permissions of the grid tab and the export
        ''' button from scratch.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    ' ResetState runs before any state permission is set and ApplyPermissionType
                    ' runs after, so a Disabled left by an earlier call does not linger once data
                    ' is back.
                    .GridTab.ControlPermissions.ResetState()

                    .ExportReportButton.ControlPermissions.ResetState()
                    ' Example: a CacheItem of Nothing gives HasNoGridData True, so export is
                    ' Disabled; with rows loaded, the reset leaves export to its other permission
                    ' settings.
                    If _currentState.HasNoGridData Then
                        .ExportReportButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If
                    .ExportReportButton.ControlPermissions.ApplyPermissionType()

                    ' The grid tab gets only a reset and an apply here, with no state rule of its
                    ' own.
                    .GridTab.ControlPermissions.ApplyPermissionType()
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

#End Region

        ''' <summary>
        ''' Confirms, asks the data layer to mark the row's user as verified and reports the
        ''' outcome; returns False when the user declines or the call fails.
        ''' </summary>
        Friend Function DBUser_Verified(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean
            With _cfg.Fields
                Dim VerifyConfirmMessage As String = "Are you sure you want to mark this Client Email Address as verified? This will allow them to log in to the web TDO"

                ' The message is a non-empty literal, so the Yes/No prompt is always shown, and
                ' answering No returns before any data call.
                If Not String.IsNullOrEmpty(VerifyConfirmMessage) Then
                    If MessageBoxHelper.ShowYesNo(VerifyConfirmMessage) = DialogResult.No Then
                        Return False
                    End If
                End If

                Dim result As DAL.Framework.ProcResult
                Dim success As Boolean = True

                ' Keyed on the row's DBUserID; the second argument is passed as Nothing.
                result = Helpers.RENNONOR.DataLayer.DBUser_Verified.Execute(row.Value(Fields.Grid_Columns.DBUserID), Nothing)

                If Not result.Success Then
                    success = False
                    ' Only non-validation failures are logged; validation failures are only shown
                    ' to the user through UserErrorMessage.
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result)
                    End If
                    MessageBoxHelper.ShowOK(result.UserErrorMessage())
                End If
                ' Refresh runs on success and failure alike and before the success message, so the
                ' grid shows the outcome by the time the user is told.
                _cfg.Refresh()

                If success Then
                    MessageBoxHelper.ShowOK("The Client Email Address is now verified")
                End If
                Return success
            End With
        End Function

        ''' <summary>
        ''' Same confirm, execute, report and refresh sequence as DBUser_Verified, calling the
        ''' verify request procedure.
        ''' </summary>
        Friend Function EmailVerifyRequest(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean
            With _cfg.Fields
                Dim VerifyConfirmMessage As String = "Are you sure you want to resend the Verify Request?"

                If Not String.IsNullOrEmpty(VerifyConfirmMessage) Then
                    If MessageBoxHelper.ShowYesNo(VerifyConfirmMessage) = DialogResult.No Then
                        Return False
                    End If
                End If

                Dim result As DAL.Framework.ProcResult
                Dim success As Boolean = True

                ' Takes the DBUserID alone; a failed result is logged and shown exactly as in
                ' DBUser_Verified.
                result = Helpers.RENNONOR.DataLayer.DBUser_VerifyRequest.Execute(row.Value(Fields.Grid_Columns.DBUserID))

                If Not result.Success Then
                    success = False
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result)
                    End If
                    MessageBoxHelper.ShowOK(result.UserErrorMessage())
                End If
                _cfg.Refresh()

                If success Then
                    MessageBoxHelper.ShowOK($"The Verification Request has been added to the queue.{vbCrLf}{vbCrLf}The user will receive an email containing instructions on how to verify their account.")
                End If
                Return success
            End With
        End Function

        ''' <summary>
        ''' Same confirm, execute, report and refresh sequence, for the two-factor setup request.
        ''' </summary>
        Friend Function ResendTwoFactorSetupEmail(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean
            With _cfg.Fields
                Dim VerifyConfirmMessage As String = "Are you sure you want to resend the Two Factor setup request?"

                If Not String.IsNullOrEmpty(VerifyConfirmMessage) Then
                    If MessageBoxHelper.ShowYesNo(VerifyConfirmMessage) = DialogResult.No Then
                        Return False
                    End If
                End If

                Dim result As DAL.Framework.ProcResult
                Dim success As Boolean = True

                result = Helpers.RENNONOR.DataLayer.DBUser_TwoFactorAuthenticatorRequest.Execute(row.Value(Fields.Grid_Columns.DBUserID))

                If Not result.Success Then
                    success = False
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result)
                    End If
                    MessageBoxHelper.ShowOK(result.UserErrorMessage())
                End If
                _cfg.Refresh()

                If success Then
                    MessageBoxHelper.ShowOK($"The Two Factor setup request has been added to the queue.{vbCrLf}{vbCrLf}The user will receive an email containing instructions on how to set up two factor authentication on their account.")
                End If
                Return success
            End With
        End Function

        ''' <summary>
        ''' Same sequence; the prompt names the user by the row's DisplayName, and a Nothing value
        ''' interpolates as an empty string.
        ''' </summary>
        Friend Function ResetPassword(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean
            With _cfg.Fields
                Dim ResetConfirmMessage As String = $"Are you sure you want to reset the password for user {row.Value(Fields.Grid_Columns.DisplayName)}?"

                If Not String.IsNullOrEmpty(ResetConfirmMessage) Then
                    If MessageBoxHelper.ShowYesNo(ResetConfirmMessage) = DialogResult.No Then
                        Return False
                    End If
                End If

                Dim result As DAL.Framework.ProcResult
                Dim success As Boolean = True

                ' The second argument is passed as False; its meaning is set by the data layer
                ' procedure.
                result = Helpers.RENNONOR.DataLayer.DBUser_AdminPasswordResetRequest.Execute(row.Value(Fields.Grid_Columns.DBUserID), False)

                If Not result.Success Then
                    success = False
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result)
                    End If
                    MessageBoxHelper.ShowOK(result.UserErrorMessage())
                End If
                ' Refreshed whether or not the request succeeded, as in the other account actions.
                _cfg.Refresh()

                If success Then
                    MessageBoxHelper.ShowOK($"The password change request has been added to the queue.{vbCrLf}{vbCrLf}The user will receive an email containing instructions on how to reset their password.")
                End If
                Return success
            End With
        End Function

    End Class
End Namespace
