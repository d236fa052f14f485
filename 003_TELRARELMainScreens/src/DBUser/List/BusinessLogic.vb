Option Explicit On
Option Strict On

Imports RalnoRo
Imports RalnoRo.Common
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Reports.DBUser.Excel
Imports TELRAREL.Common.Screens
Imports TELRAREL.Common.Structures

Namespace DBUser.List
    ''' <summary>
    ''' Event and action logic for the user list screen: filters, grid buttons, exports and password
    ''' or two-factor requests. Button availability follows from whether grid data is loaded.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

#Region "Initialise"
        Public Sub New(config As Configuration)
            _cfg = config

        End Sub
#End Region

#Region "State"
        ''' <summary>
        ''' Holds the last result of GetState. It stays Nothing until RefreshState first runs.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

        Protected Function GetState() As State
            Dim CurrentState As State

            With _cfg.Fields
                ' HasNoGridData is True when no data has been loaded yet or the loaded data is
                ' empty. Because every filter change sets CacheItem to Nothing, the state reads as
                ' "no data" until the grid is reloaded.
                CurrentState = New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
            End With

            Return CurrentState
        End Function
#End Region

#Region "Buttons"
        Public Sub ADDDBUSERBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                WinForms.Base.App.MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters)
            End With
        End Sub

        Public Sub DBUser_PasswordResetRequiredAllButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                'Ok to get loaded state
                'Don't do reset if the proc/email insert fails.
                _cfg.BusinessLogic.DBUser_PasswordResetRequiredAll()
            End With
        End Sub

        Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try
                    ' The report takes the current filter control values. Any filter edit drops
                    ' the grid data and, through RefreshState, disables this button, so an export
                    ' is only reachable after a reload with these values.
                    Dim rptHelper As New ReportHelper(New Report(CType(.DBSearchTextFilterTextBox.Value, String), .UserRoleIDFilterComboBox.SelectedValue, .FilterTeamRoleIDFilterComboBox.SelectedValue, .FilterTaxAuthorityIDFilterComboBox.SelectedValue, .IsCompositeActiveFilterCheckBox.IsChecked.Value))
                    If Not rptHelper.OpenAsExcel() Then WinForms.Helpers.MessageBoxHelper.ShowOK(rptHelper.ErrorMessage)
                Catch ex As CacheItemException
                    MainForm.LogCustomMethodException(ex)
                    WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    WinForms.Helpers.MessageBoxHelper.ShowOK($"An error occurred while exporting the report:{vbNewLine}{vbNewLine}{ex.Message}")
                End Try
            End With
        End Sub

        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    'NOTE: If the TAB key (Not SHIFT + TAB) is pressed here, the form will cascade down to a 
                    'control and the event will fire again when that control will be notified. This may/will cause issues
                    'when multi-layered modal classes are instnaciated
                    If e.KeyCode = Keys.F11 Then
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                    ElseIf e.KeyCode = Keys.F4 Then
                        ' A zero-width expanded filter column means the panel is collapsed, so F4
                        ' highlights whichever of the expand or collapse buttons currently
                        ' applies.
                        If WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        ' Keyboard shortcuts honour the same permission as the button. The button
                        ' is selected before the handler runs, so focus leaves the filter control
                        ' first.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            With _cfg.Fields
                If Not .Grid.IsInitialised Then .Grid.Initialise()
                ' The grid is reloaded on first show, after an edit marked it dirty, or when its
                ' cached data is no longer valid. Only then is the grid's dependency permission
                ' enabled.
                If Not _cfg.IsInitialised OrElse .Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                    _cfg.DataBinder.Refresh_Grid()
                    .Grid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled
                End If
            End With
        End Sub
#End Region

#Region "Grid"
        Public Sub Grid_ButtonClick(sender As Object, ByVal buttonName As String, row As WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName
                    ' These case strings must match the grid button names exactly. An unmatched
                    ' name is ignored silently.
                    Case "GRID_EDITDBUSERBUTTON"
                        ' Rows without a DBUserID do not open the details screen.
                        If row.Value(Fields.Grid_Columns.DBUserID) IsNot Nothing Then

                            'pass in the user id for the selected row
                            WinForms.Base.App.MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters() With {.DBUserID = CType(row.Value(Fields.Grid_Columns.DBUserID), Integer?)})
                        End If

                    Case "GRID_RESETPASSWORDBUTTON"
                        Try
                            'call the user reset password method
                            Dim result As ICustomMethodResult = CType(_cfg.BusinessLogic.Grid_ResetPasswordButton_Action(row), ICustomMethodResult)
                            If result.HasMessage Then WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserMessage)
                        Catch ex As Exception
                            MainForm.LogCustomMethodException(ex)
                            WinForms.Helpers.MessageBoxHelper.ShowOK($"An error occurred while performing the button action:{vbNewLine}{vbNewLine}{ex.Message}")
                            Exit Sub
                        End Try

                    ' Unlike the reset case, this call has no handler here, so an exception from
                    ' it is not caught in this method.
                    Case "GRID_RESENDTWOFACTORSETUPEMAILBUTTON"
                        'Resend the TwoFactorSetupEmail typically when the DBClientSecret is expired because they didnt set up in the time period.
                        _cfg.BusinessLogic.ResendTwoFactorSetupEmail(row)

                End Select

            End With
        End Sub

        Friend Sub Grid_RowDoubleClick(sender As Object, row As WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' A double-click acts like the edit button when that button is Enabled. It also
                ' does so when the button is only Visible, provided it is neither a data action
                ' nor modal.
                If Fields.Grid_Columns.EditDBUserButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled OrElse
                   (Fields.Grid_Columns.EditDBUserButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Visible AndAlso
                   Not Fields.Grid_Columns.EditDBUserButton.IsDataAction AndAlso
                   Not Fields.Grid_Columns.EditDBUserButton.ControlPermissions.IsModal) Then

                    Grid_ButtonClick(sender, "GRID_EDITDBUSERBUTTON", row)
                End If
            End With
        End Sub
#End Region

#Region "Filters"
#Region "Expand Filter Panel"
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                'Drop the grid data so it can reload, no state change when hide filter panel
                Grid_DATA.CacheItem = Nothing

                'Now refresh on filter
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()

            End With
        End Sub

        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' Fresh spawn parameters stop values passed in when the screen opened from being
                ' applied again after clearing.
                _cfg.SpawnParameters = New SpawnParameters()

                'Null EllipsesValues and clear DisplayValues
                .DBSearchTextFilterTextBox.Value = Nothing
                .UserRoleIDFilterComboBox.SelectedValue = Nothing
                .FilterTeamRoleIDFilterComboBox.SelectedValue = Nothing
                .FilterTaxAuthorityIDFilterComboBox.SelectedValue = Nothing
                ' Clearing sets the active filter back to checked, not to unchecked.
                .IsCompositeActiveFilterCheckBox.IsChecked = True


                'Now refresh
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()

            End With
        End Sub
#End Region

#Region "Collapse Filter Panel"


        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            'Panel is moving right, record locks is expanding left
            WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' The cast assumes the content panel is a TableLayoutPanel. Controls(0) needs at least
            ' one child, or this line throws.
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
        End Sub
#End Region

#Region "ExpandFilterButtonClick"
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            'Panel is moving left, record locks is collapsing right
            WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub
#End Region

        ''' <summary>
        ''' The four handlers below share this body. It updates the Filter button, drops the loaded
        ''' rows and recomputes state directly. It does this instead of letting a state change
        ''' reapply every screen rule, which would disable the whole screen until a filter is
        ''' applied.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'Now see if the filter panel has change to invalid or valid
                    If _cfg.DataBinder.Filters_IsValid Then
                        ' The Filter button is gated through the modal permission layer, so
                        ' invalid filter values block the reload without touching its other
                        ' permission layers.
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    'Drop the grid data so it can reload, which will force state change, here though we want to prevent the State change otherwise
                    'the RefreshState() will make the screen permissions re-apply state rules and everything will get toggled to disabled etc.
                    'until a filter is applied. Its also faster because if the filter is invalid it doesnt load.
                    Grid_DATA.CacheItem = Nothing

                    'Drop any content panels that will now most likely not be valid
                    If _cfg.IsInitialised Then
                        ' Only after the first load does editing a filter mark the applied filter
                        ' as stale and hide the content panels. During initial setup these may not
                        ' be ready.
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    'No longer causing the state to change so now manually change the state
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs even when nothing was thrown here, so an abort flag already set on the
                ' configuration still ends in the critical error screen.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub UserRoleIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    'Now see if the filter panel has change to invalid or valid
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    'Drop the grid data so it can reload, which will force state change, here though we want to prevent the State change otherwise
                    'the RefreshState() will make the screen permissions re-apply state rules and everything will get toggled to disabled etc.
                    'until a filter is applied. Its also faster because if the filter is invalid it doesnt load.
                    Grid_DATA.CacheItem = Nothing

                    'Drop any content panels that will now most likely not be valid
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    'No longer causing the state to change so now manually change the state
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub FilterTeamRoleIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    'Now see if the filter panel has change to invalid or valid
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    'Drop the grid data so it can reload, which will force state change, here though we want to prevent the State change otherwise
                    'the RefreshState() will make the screen permissions re-apply state rules and everything will get toggled to disabled etc.
                    'until a filter is applied. Its also faster because if the filter is invalid it doesnt load.
                    Grid_DATA.CacheItem = Nothing

                    'Drop any content panels that will now most likely not be valid
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    'No longer causing the state to change so now manually change the state
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub FilterTaxAuthorityIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    'Now see if the filter panel has change to invalid or valid
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    'Drop the grid data so it can reload, which will force state change, here though we want to prevent the State change otherwise
                    'the RefreshState() will make the screen permissions re-apply state rules and everything will get toggled to disabled etc.
                    'until a filter is applied. Its also faster because if the filter is invalid it doesnt load.
                    Grid_DATA.CacheItem = Nothing

                    'Drop any content panels that will now most likely not be valid
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    'No longer causing the state to change so now manually change the state
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub IsCompositeActiveFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    'Now see if the filter panel has change to invalid or valid
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    'Drop the grid data so it can reload, which will force state change, here though we want to prevent the State change otherwise
                    'the RefreshState() will make the screen permissions re-apply state rules and everything will get toggled to disabled etc.
                    'until a filter is applied. Its also faster because if the filter is invalid it doesnt load.
                    Grid_DATA.CacheItem = Nothing

                    'Drop any content panels that will now most likely not be valid
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    'No longer causing the state to change so now manually change the state
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
#End Region

#Region "State Change"

        ''' <summary>
        ''' Rebuilds the screen state and reapplies permissions for the export button and grid tab.
        ''' Each permission is reset before the state rule is set and then applied, so a Disabled
        ''' left from an earlier empty grid does not stick once data is loaded.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    'Reset the permissions so they set correctly
                    .GridTab.ControlPermissions.ResetState()
                    .ExportReportButton.ControlPermissions.ResetState()

                    'Buttons
                    If _currentState.HasNoGridData Then
                        ' Only the empty case sets a state rule. With data present, the button
                        ' keeps whatever the reset and the other permission layers give it.
                        .ExportReportButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    .ExportReportButton.ControlPermissions.ApplyPermissionType()
                    .GridTab.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "Methods"

#Region "Grid Methods"
        ''' <summary>
        ''' Returns False if the user declines or the request fails. The confirmation text is never
        ''' empty, so the prompt is always shown.
        ''' </summary>
        Friend Function DBUser_PasswordResetRequiredAll() As Boolean
            With _cfg.Fields
                Dim result As ProcResult
                Dim isProcOK As Boolean = True

                Dim sMsg As String
                sMsg = "Are you sure you want to reset the password for all internal users?"

                If Not String.IsNullOrEmpty(sMsg) AndAlso WinForms.Helpers.MessageBoxHelper.ShowYesNo(sMsg) = DialogResult.No Then
                    Return False

                Else
                    result = RENNONOR.DataLayer.DBUser_PasswordResetRequestAll.Execute(True)
                    If Not result.Success Then
                        'Log the error if necceassary ==> Message to development team.
                        isProcOK = False
                        ' Validation and business-rule failures are only shown to the user. Other
                        ' failures are also logged.
                        If Not result.IsNotValidation Then
                            'INVALID INPUT OR BUSINESS LOGIC
                        Else
                            MainForm.LogScreenProcResultError(result)
                        End If
                        'User message.
                        WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
                    End If

                    'Refresh the current screen.
                    _cfg.Refresh()
                    If isProcOK Then WinForms.Helpers.MessageBoxHelper.ShowOK($"The Password Reset Request has been added to the queue.{ControlChars.NewLine}{ControlChars.NewLine}All internal users will receive an email containing their username and a temporary password. They will be required to change their password on first login.")
                    Return isProcOK
                End If
            End With
        End Function

        Friend Function ResendTwoFactorSetupEmail(row As WinForms.Controls.Grids.GridRow) As Boolean
            With _cfg.Fields
                Dim result As ProcResult
                Dim isProcOK As Boolean = True

                Dim sMsg As String
                sMsg = "Are you sure you want to resend the Two Factor setup request?"

                If Not String.IsNullOrEmpty(sMsg) AndAlso WinForms.Helpers.MessageBoxHelper.ShowYesNo(sMsg) = DialogResult.No Then
                    Return False

                Else
                    ' DBUserID is passed as a nullable Integer, so a row without an id reaches the
                    ' procedure as Nothing.
                    result = RENNONOR.DataLayer.DBUser_TwoFactorAuthenticatorRequest.Execute(CType(row.Value(Fields.Grid_Columns.DBUserID), Integer?))
                    If Not result.Success Then
                        'Log the error if necceassary ==> Message to development team.
                        isProcOK = False
                        If Not result.IsNotValidation Then
                            'INVALID INPUT OR BUSINESS LOGIC
                        Else
                            MainForm.LogScreenProcResultError(result)
                        End If
                        'User message.
                        WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
                    End If

                    'Refresh the current screen.
                    _cfg.Refresh()
                    If isProcOK Then WinForms.Helpers.MessageBoxHelper.ShowOK($"The Two Factor setup request has been added to the queue.{ControlChars.NewLine}{ControlChars.NewLine}The user will receive an email containing instructions on how to set up two factor authentication on their account.")
                    Return isProcOK
                End If
            End With
        End Function

        ''' <summary>
        ''' Returns CustomMethodSuccess when the user declines as well, so declining shows no error.
        ''' On failure it returns before the refresh.
        ''' </summary>
        Friend Function Grid_ResetPasswordButton_Action(row As WinForms.Controls.Grids.GridRow) As Object
            With _cfg.Fields
                Dim result As ProcResult

                If WinForms.Helpers.MessageBoxHelper.ShowYesNo($"Are you sure you want to reset the password for User '{row.Value(Fields.Grid_Columns.DisplayName)}'?") = DialogResult.Yes Then
                    result = RENNONOR.DataLayer.DBUser_AdminPasswordResetRequest.Execute(CType(row.Value(Fields.Grid_Columns.DBUserID), Integer?), False)

                    If Not result.Success Then
                        Return New CustomMethodError(result)
                    End If

                    'Check what we need to display for the message
                    If CType(row.Value(Fields.Grid_Columns.IsWebUser), Boolean) Then
                        WinForms.Helpers.MessageBoxHelper.ShowOK($"The Password Reset Request has been added to the queue.{ControlChars.NewLine}{ControlChars.NewLine}The User will receive an email containing instructions on how to reset their password.")
                    Else
                        'Windows user
                        WinForms.Helpers.MessageBoxHelper.ShowOK($"The Password Reset Request has been added to the queue.{ControlChars.NewLine}{ControlChars.NewLine}The User will receive an email containing their username and a temporary password. They will be required to change their password on first login.")
                    End If

                    _cfg.Refresh()

                End If

                Return New CustomMethodSuccess
            End With
        End Function
#End Region

#End Region

    End Class

End Namespace
