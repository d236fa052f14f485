' Drives a details screen that shows CCH tax return export log rows and related event log rows on
' two grid tabs, with a filter panel above them. Every handler works through the shared
' configuration in _cfg, which supplies the fields, the data binder, the spawn parameters and
' Refresh. Editing any filter clears the cached data in Grid_DATA and
' EventLog_CCHTaxReturnExportGrid_DATA and, once the screen is initialised, hides the content
' panel and clears the filter-clicked flag. The Filter and Clear buttons then set that flag and
' call Refresh. RefreshState derives a State from the selected tab and reapplies control
' permissions, and several handlers turn any exception into an abort-and-close that is reported to
' the main form.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Structures
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Screens.CCHTaxReturnExportLog.Details.Filters
Imports TELRAREL.Common.Screens.CCHTaxReturnExportLog.Details.Grids
Imports TELRAREL.Common.Screens.EventLog.Details.Grids
Imports TELRAREL.Common.Screens.Client
Imports TELRAREL.Common.Screens.EventLog
Imports TELRAREL.Common.Screens.TaxReturn
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Screens


Namespace CCHTaxReturnExportLog.Details

	Public Class BusinessLogic
#Region "Variables"
		''' <summary>
		''' Screen configuration passed in at construction; every method here reads or changes the
		''' screen only through it.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Assigned only by RefreshState, so CurrentState returns Nothing until RefreshState has
		''' run once.
		''' </summary>
		Private _currentState As State
#End Region

#Region "Properties"
		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property
#End Region

#Region "Constructor"
		Public Sub New(ByVal config As Main.Screens.CCHTaxReturnExportLog.Details.Configuration)

			_cfg = config

		End Sub
#End Region

#Region "Methods.Screen"
		''' <summary>
		''' Any tab switch triggers a full screen refresh rather than refreshing only the grid of
		''' the newly selected tab.
		''' </summary>
		Friend Sub TabChanged(sender As Object, e As EventArgs)

			_cfg.Refresh()

		End Sub

#End Region

#Region "Methods.Control"

		''' <summary>
		''' F4 highlights the expand or collapse button to match the panel's current width. Alt+F
		''' and Alt+L select the Filter or Clear button and run its handler, but only when that
		''' button's current permission is Enabled. F11 and Alt+C return at once without acting in
		''' this handler.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
			Try


				With _cfg

					If e.KeyCode = Keys.F11 Then

						Exit Sub

					ElseIf e.Alt = True And e.KeyCode = Keys.C Then

						Exit Sub

					ElseIf e.KeyCode = Keys.F4 Then

						' A zero-width expanded filter column means the panel is collapsed, so the
						' expand button is the one highlighted.
						If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then

							.Fields.FilterPanelExpandButton.Highlight()

						Else

							.Fields.FilterPanelCollapseButton.Highlight()

						End If

					ElseIf e.Alt = True And e.KeyCode = Keys.F Then

						If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then

							.Fields.FilterPanelFilterButton.Select()

							' Nothing is passed for both arguments; FilterButton_Click does not
							' read sender or e.
							.BusinessLogic.FilterButton_Click(Nothing, Nothing)

						End If

					ElseIf e.Alt = True And e.KeyCode = Keys.L Then

						If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then

							.Fields.FilterPanelClearButton.Select()

							.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)

						End If

					End If

				End With

			Catch ex2 As TELRAREL.Common.Structures.ScreenDataException

				' A ScreenDataException passes its parameter text and user message on; any other
				' exception passes only the exception itself.
				_cfg.SetAbortAndClose(ex2, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage, Nothing)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				' Runs whether or not an exception was caught, so an abort flag already set on
				' _cfg is also reported.
				If _cfg.IsAbortAndClose Then

					My.Forms.MainForm.ScreenCriticalError(_cfg)

				End If

			End Try
		End Sub
#End Region

#Region "Methods.Grid"
		''' <summary>
		''' Initialises the grid the first time, then reloads it only when the screen is not
		''' initialised, the grid is dirty or Grid_DATA is not valid. For example, an initialised
		''' screen with a clean grid and valid cache skips the data binder and keeps its rows. After
		''' a reload, the grid's dependency permission is set to Enabled.
		''' </summary>
		Public Sub RefreshGrids_GridTab(ByVal sender As System.Object, ByVal e As System.EventArgs)
			'ALLOW ACCESS TO THESE PUBLIC METHODS
			'SO THEY MAY BE USED BEYOND THE SCOPE OF THE BUSINESS LAYER.
			'EG FROM A SCREEN OVER-RIDE.

			If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

			If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then

				_cfg.DataBinder.Refresh_Grid()

				_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

			End If

		End Sub

		''' <summary>
		''' Same pattern as RefreshGrids_GridTab, but it uses the event log grid's own
		''' initialisation, dirty flag and cache, so refreshing one tab does not reload the other.
		''' </summary>
		Public Sub RefreshGrids_EventLog_CCHTaxReturnExportTab(ByVal sender As System.Object, ByVal e As System.EventArgs)
			'ALLOW ACCESS TO THESE PUBLIC METHODS
			'SO THEY MAY BE USED BEYOND THE SCOPE OF THE BUSINESS LAYER.
			'EG FROM A SCREEN OVER-RIDE.

			If Not _cfg.Fields.EventLog_CCHTaxReturnExportGrid.IsInitialised Then _cfg.Fields.EventLog_CCHTaxReturnExportGrid.Initialise()

			If Not _cfg.IsInitialised OrElse _cfg.Fields.EventLog_CCHTaxReturnExportGrid.IsDirty OrElse Not EventLog_CCHTaxReturnExportGrid_DATA.IsValid Then

				_cfg.DataBinder.Refresh_EventLog_CCHTaxReturnExportGrid()

				_cfg.Fields.EventLog_CCHTaxReturnExportGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

			End If

		End Sub

		''' <summary>
		''' Chooses the action by button name, which must match the column button names exactly; any
		''' other name does nothing. Each case first returns without acting when the row has no
		''' TaxReturnExportLogID value.
		''' </summary>
		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

			With _cfg.Fields

				Select Case buttonName

					Case "GRID_EDITCCHTAXRETURNEXPORTLOGBUTTON"

						If row.Value(Fields.Grid_Columns.TaxReturnExportLogID) Is Nothing Then Exit Sub

						' The editor opens as a dialog, and its result decides whether the screen
						' refreshes.
						Dim result = App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.CCHTaxReturnExportLog.Editor.Configuration), New TELRAREL.Main.Screens.CCHTaxReturnExportLog.Editor.SpawnParameters With {
							.TaxReturnExportLogID = row.Value(Fields.Grid_Columns.TaxReturnExportLogID)
						   })
						' Refreshes when the dialog was not cancelled, and also after a cancel
						' whose result reports HasRowVersionValidation.
						If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
							_cfg.Refresh()
						End If

					Case "GRID_EDITTAXRETURNBUTTON"
						If row.Value(Fields.Grid_Columns.TaxReturnExportLogID) Is Nothing Then Exit Sub
						' Opens the tax return details as a separate screen keyed by the row's
						' TaxReturnID; the return value is not used and no refresh follows.
						App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.TaxReturn.Details.Configuration), New TELRAREL.Main.Screens.TaxReturn.Details.SpawnParameters With
							{
								.TaxReturnID = row.Value(Fields.Grid_Columns.TaxReturnID)
							}, False)


					Case "GRID_EDITCLIENTBUTTON"
						If row.Value(Fields.Grid_Columns.TaxReturnExportLogID) Is Nothing Then Exit Sub
						' Opens the client details screen keyed by the row's ClientID, also
						' without a refresh.
						App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.Client.Details.Configuration), New TELRAREL.Main.Screens.Client.Details.SpawnParameters With
							{.ClientID = row.Value(Fields.Grid_Columns.ClientID)
						 }, False)

				End Select

			End With

		End Sub

		''' <summary>
		''' Handles the one button on the event log grid, using the same dialog-then-refresh rule as
		''' the export log editor.
		''' </summary>
		Public Sub EventLog_CCHTaxReturnExportGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

			With _cfg.Fields

				Select Case buttonName

					Case "EVENTLOG_CCHTAXRETURNEXPORTGRID_EDITEVENTLOGBUTTON"
						If row.Value(Fields.EventLog_CCHTaxReturnExportGrid_Columns.EventLogID) Is Nothing Then Exit Sub
						Dim result = App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.EventLog.Editor.Configuration), New TELRAREL.Main.Screens.EventLog.Editor.SpawnParameters With
							{
								.EventLogID = row.Value(Fields.EventLog_CCHTaxReturnExportGrid_Columns.EventLogID)
							})
						If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
							_cfg.Refresh()
						End If


				End Select

			End With

		End Sub

		''' <summary>
		''' A double-click acts as the edit button only when the row's HasErrorOrWarningMessage
		''' value is true and the button is Enabled, or is Visible, not a data action and not modal.
		''' For example, a row with an Enabled button but HasErrorOrWarningMessage False does
		''' nothing. The brackets make the permission test a single operand of the final AndAlso.
		''' </summary>
		Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

			With _cfg.Fields

				If (.Grid_Columns.EditCCHTaxReturnExportLogButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse
				(.Grid_Columns.EditCCHTaxReturnExportLogButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible AndAlso
					Not .Grid_Columns.EditCCHTaxReturnExportLogButton.IsDataAction AndAlso Not .Grid_Columns.EditCCHTaxReturnExportLogButton.ControlPermissions.IsModal)) AndAlso row.Value(.Grid_Columns.HasErrorOrWarningMessage) Then

					Grid_ButtonClick(sender, "GRID_EDITCCHTAXRETURNEXPORTLOGBUTTON", row)

				End If

			End With

		End Sub

		''' <summary>
		''' Same permission rule as the export log grid, without the error or warning check. AndAlso
		''' binds tighter than OrElse, so the Visible branch also needs both of its extra checks to
		''' pass.
		''' </summary>
		Friend Sub EventLog_CCHTaxReturnExportGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

			With _cfg.Fields

				If .EventLog_CCHTaxReturnExportGrid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse
				(.EventLog_CCHTaxReturnExportGrid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible AndAlso
					Not .EventLog_CCHTaxReturnExportGrid_Columns.EditEventLogButton.IsDataAction AndAlso Not .EventLog_CCHTaxReturnExportGrid_Columns.EditEventLogButton.ControlPermissions.IsModal) Then

					EventLog_CCHTaxReturnExportGrid_ButtonClick(sender, "EVENTLOG_CCHTAXRETURNEXPORTGRID_EDITEVENTLOGBUTTON", row)

				End If

			End With

		End Sub

#End Region

#Region "Methods.Filter"
		''' <summary>
		''' Rejects a reversed date range before filtering. For example, From 10/05 with To 01/05
		''' shows the message and returns with the caches and flag untouched. If either date is
		''' empty, the nullable comparison yields Nothing, which If treats as False, so no message
		''' is shown.
		''' </summary>
		Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)
			Dim msg As New List(Of String)
			With _cfg.Fields
				If (.DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value) Then
					msg.Add("'Export Date From' cannot be after 'Export Date To'")
				End If
			End With

			If msg.Count > 0 Then
				MessageBoxHelper.ShowOK(String.Join(vbCrLf, msg), False)
				Return
			End If

			' Clearing both caches before setting the flag and refreshing forces both grids to
			' reload under the new criteria.
			Grid_DATA.CacheItem = Nothing
			EventLog_CCHTaxReturnExportGrid_DATA.CacheItem = Nothing
			_cfg.IsFilterButtonClicked = True
			_cfg.Refresh()

		End Sub

		Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)

			With _cfg.Fields

				Grid_DATA.CacheItem = Nothing
				EventLog_CCHTaxReturnExportGrid_DATA.CacheItem = Nothing
				' A fresh SpawnParameters instance discards any values the screen was opened with,
				' alongside the cleared filter controls.
				_cfg.SpawnParameters = New SpawnParameters
				.DBSearchTextFilterTextBox.Value = Nothing
				.CCHExportStatusIDFilterComboBox.SelectedValue = Nothing
				.DateFromFilterDatePicker.Value = Nothing
				.DateToFilterDatePicker.Value = Nothing
				_cfg.IsFilterButtonClicked = False
				_cfg.Refresh()

			End With

		End Sub

		''' <summary>
		''' After collapsing, focus moves onward from the first control in the content panel. This
		''' relies on that panel holding at least one control, because Controls(0) throws on an
		''' empty collection.
		''' </summary>
		Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)

			App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

			_cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True)

		End Sub

		''' <summary>
		''' After expanding the panel, focus goes to the first filter control.
		''' </summary>
		Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)

			App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

			_cfg.SelectFirstFilter()

		End Sub

#Region "Methods.Filter.TextChanged"

		''' <summary>
		''' Enables or disables the Filter button through its modal permission according to the data
		''' binder's filter validity, then drops both caches. The three handlers below repeat these
		''' steps for the other filters.
		''' </summary>
		Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid Then

						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

					Else

						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible_Disabled

					End If

					Grid_DATA.CacheItem = Nothing
					EventLog_CCHTaxReturnExportGrid_DATA.CacheItem = Nothing

					' Before the screen is initialised, the content visibility and the
					' filter-clicked flag are left alone, so filter values set during screen setup
					' do not hide the content.
					If _cfg.IsInitialised Then

						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)

					End If

				End With

			Catch ex2 As TELRAREL.Common.Structures.ScreenDataException

				_cfg.SetAbortAndClose(ex2, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage, Nothing)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				If _cfg.IsAbortAndClose Then

					My.Forms.MainForm.ScreenCriticalError(_cfg)

				End If

			End Try

		End Sub
#End Region

#Region "Methods.Filter.SelectedValueChanged"

		''' <summary>
		''' Same steps as DBSearchTextFilterTextBox_TextChanged, run when the export status
		''' selection changes.
		''' </summary>
		Public Sub CCHExportStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid Then

						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

					Else

						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible_Disabled

					End If

					Grid_DATA.CacheItem = Nothing
					EventLog_CCHTaxReturnExportGrid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then

						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)

					End If

				End With

			Catch ex2 As TELRAREL.Common.Structures.ScreenDataException

				_cfg.SetAbortAndClose(ex2, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage, Nothing)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				If _cfg.IsAbortAndClose Then

					My.Forms.MainForm.ScreenCriticalError(_cfg)

				End If

			End Try

		End Sub

		''' <summary>
		''' Same steps as DBSearchTextFilterTextBox_TextChanged, run when the start date changes.
		''' </summary>
		Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid Then

						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

					Else

						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible_Disabled

					End If

					Grid_DATA.CacheItem = Nothing
					EventLog_CCHTaxReturnExportGrid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then

						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)

					End If

				End With

			Catch ex2 As TELRAREL.Common.Structures.ScreenDataException

				_cfg.SetAbortAndClose(ex2, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage, Nothing)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				If _cfg.IsAbortAndClose Then

					My.Forms.MainForm.ScreenCriticalError(_cfg)

				End If

			End Try

		End Sub

		''' <summary>
		''' Same steps as DBSearchTextFilterTextBox_TextChanged, run when the end date changes.
		''' </summary>
		Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

			Try

				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid Then

						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

					Else

						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible_Disabled

					End If

					Grid_DATA.CacheItem = Nothing
					EventLog_CCHTaxReturnExportGrid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then

						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)

					End If

				End With

			Catch ex2 As TELRAREL.Common.Structures.ScreenDataException

				_cfg.SetAbortAndClose(ex2, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage, Nothing)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				If _cfg.IsAbortAndClose Then

					My.Forms.MainForm.ScreenCriticalError(_cfg)

				End If

			End Try

		End Sub
#End Region

#Region "Methods.Filter.Leave"

		''' <summary>
		''' On leaving the picker, a date outside its MinValue to MaxValue range shows a message
		''' with the limit as dd/MM/yyyy and clears the value. The second check then sees the
		''' cleared value, so at most one message appears.
		''' </summary>
		Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields

				If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK(String.Format("'Export Date From' cannot be before {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MinValue), False)
					.DateFromFilterDatePicker.Value = Nothing
				End If
				If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK(String.Format("'Export Date From' cannot be after {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MaxValue), False)
					.DateFromFilterDatePicker.Value = Nothing
				End If
			End With

		End Sub

		''' <summary>
		''' Same range check as DateFromFilterDatePicker_Leave, applied to the end-date picker.
		''' </summary>
		Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields

				If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK(String.Format("'Export Date To' cannot be before {0:dd/MM/yyyy}", .DateToFilterDatePicker.MinValue), False)
					.DateToFilterDatePicker.Value = Nothing
				End If
				If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK(String.Format("'Export Date To' cannot be after {0:dd/MM/yyyy}", .DateToFilterDatePicker.MaxValue), False)
					.DateToFilterDatePicker.Value = Nothing
				End If
			End With

		End Sub
#End Region

#End Region

#Region "Methods.State"

		''' <summary>
		''' The State constructor receives one Boolean, True when the selected tab's name equals the
		''' event log tab's name.
		''' </summary>
		Protected Function GetState() As State

			With _cfg.Fields

				Return New State( _
				  .Tabs.SelectedTab = .EventLog_CCHTaxReturnExportTab.Name _
					)

			End With

		End Function

		''' <summary>
		''' First captures the state and resets every control's permissions, then sets the state
		''' permissions, and last applies them. Resetting first keeps a Visible state from an
		''' earlier call from carrying over. The two tabs are only reset and reapplied and get no
		''' state permission here.
		''' </summary>
		Public Sub RefreshState()

			Try

				With _cfg.Fields

					_currentState = GetState()

					.GridTab.ControlPermissions.ResetState()
					.EventLog_CCHTaxReturnExportTab.ControlPermissions.ResetState()

					.DBSearchTextFilterTextBox.ControlPermissions.ResetState()
					.CCHExportStatusIDFilterComboBox.ControlPermissions.ResetState()
					.DateFromFilterDatePicker.ControlPermissions.ResetState()
					.DateToFilterDatePicker.ControlPermissions.ResetState()

					' Each of the four filters is set to Visible only when the state reports
					' IsCCHTaxReturnExportTab; otherwise it keeps the value left by ResetState.
					If _currentState.IsCCHTaxReturnExportTab Then
						.DBSearchTextFilterTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
					End If

					If _currentState.IsCCHTaxReturnExportTab Then
						.CCHExportStatusIDFilterComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
					End If

					If _currentState.IsCCHTaxReturnExportTab Then
						.DateFromFilterDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
					End If

					If _currentState.IsCCHTaxReturnExportTab Then
						.DateToFilterDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
					End If

					' Permissions are applied only after all state values are set, so each control
					' shows the combined result.
					.DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
					.CCHExportStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
					.DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
					.DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()

					.GridTab.ControlPermissions.ApplyPermissionType()
					.EventLog_CCHTaxReturnExportTab.ControlPermissions.ApplyPermissionType()

				End With

			Catch ex2 As TELRAREL.Common.Structures.ScreenDataException

				_cfg.SetAbortAndClose(ex2, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage, Nothing)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				If _cfg.IsAbortAndClose Then

					My.Forms.MainForm.ScreenCriticalError(_cfg)

				End If

			End Try

		End Sub
#End Region

	End Class

End Namespace
