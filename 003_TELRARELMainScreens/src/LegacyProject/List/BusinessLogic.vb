' Handles the events of the legacy project list screen: the filter panel controls, loading and
' actions on the grid, Excel export and keyboard shortcuts. Every filter change runs the same
' steps: check filter validity to enable or disable the Filter button, drop the cached grid data,
' hide the content panel once the screen is initialised, and recompute state. The Filter and Clear
' buttons also drop the cache and then call the configuration's Refresh, with
' IsFilterButtonClicked recording whether filtering was requested. RefreshState builds a State
' from whether the cached grid data is missing or empty, and uses it to disable export. All shared
' state lives in the Configuration given to the constructor and in Grid_DATA.CacheItem.
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Reports
Imports TELRAREL.Common.Structures
Imports Telerik.WinControls.GridView
Imports TelrarelClientSelector = TELRAREL.Main.Screens.Client.Selector
Imports TelrarelProjectDetails = TELRAREL.Main.Screens.Project.Details
Imports TelrarelLegacyProjectDetails = TELRAREL.Main.Screens.LegacyProject.Details

Namespace LegacyProject.List
	''' <summary>
	''' Holds no data of its own apart from CurrentState. Every handler reads and writes the screen
	''' through the configuration passed in at construction.
	''' </summary>
	Public Class BusinessLogic
		''' <summary>
		''' Gives access to the screen's fields, data binder, spawn parameters, initialisation and
		''' abort flags, and the filter-clicked flag.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		
		''' <summary>
		''' Only RefreshState assigns this, so it is Nothing until RefreshState has run at least
		''' once.
		''' </summary>
		Friend ReadOnly Property CurrentState() As State
			Get
				Return _currentState
			End Get
		End Property
		
		Private _currentState As State
		
		''' <summary>
		''' The configuration must be fully built before any handler fires, because every member
		''' dereferences it without a null check.
		''' </summary>
		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub
		
		''' <summary>
		''' Builds the Excel report from the filter controls' current values. The client is taken
		''' from the ClientID field, not from the selector's displayed text.
		''' </summary>
		Public Sub ExportReportButton_Click(	ByVal sender As System.Object,
												ByVal e As System.EventArgs)
			With _cfg.Fields
				Try
					Dim reportHelper As New ReportHelper(New TELRAREL.Common.Reports.LegacyProject.Excel.Report(.FileHolderUIDFilterComboBox.SelectedValue,
																				 .ClientID,
																				 .FilterTaxYearFilterComboBox.SelectedValue,
																				 .ProjectTypeIDFilterComboBox.SelectedValue,
																				 .OfficeIDFilterComboBox.SelectedValue,
																				 .TaxContactUIDFilterComboBox.SelectedValue,
																				 .AdminUIDFilterComboBox.SelectedValue,
																				 .ProjectComplexityIDFilterComboBox.SelectedValue,
																				 .LegacyProjectStatusIDFilterComboBox.SelectedValue,
																				 .TeamMemberUIDFilterComboBox.SelectedValue,
																				 .IsConvertibleFilterCheckBox.IsChecked.Value))
					' OpenAsExcel reports failure by returning False and exposing ErrorMessage, so
					' this path shows the message instead of throwing.
					If reportHelper.OpenAsExcel() = False Then
						MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
					End If
				Catch ex As CacheItemException
					MainForm.LogCustomMethodException(ex)
					MessageBoxHelper.ShowOK(ex.UserErrorMessage)
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex)
					' Builds "An error occurred while exporting the report:", followed by two line
					' breaks and the exception message.
					MessageBoxHelper.ShowOK(String.Format("{0} exporting the report:{1}{2}{3}", "An error occurred while", vbNewLine, vbNewLine, ex.Message))
				End Try
			End With
		End Sub
		
		''' <summary>
		''' Maps keyboard shortcuts to filter panel actions. Any failure marks the screen for abort,
		''' and the Finally block then escalates it.
		''' </summary>
		Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
			
			Try
				With _cfg
					' F11 and Alt+C match but do nothing, so those keys stop here and never reach
					' the later branches.
					If e.KeyCode = System.Windows.Forms.Keys.F11 Then
						
					ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then
						
					ElseIf e.KeyCode = System.Windows.Forms.Keys.F4 Then
						'Toggle filter panel
						If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
							' A zero-width expanded filter column means the panel is collapsed, so
							' F4 highlights the expand button; any other width highlights the
							' collapse button.
							_cfg.Fields.FilterPanelExpandButton.Highlight()
						Else
							_cfg.Fields.FilterPanelCollapseButton.Highlight()
						End If
						
					ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.F Then
						'Filter Button
						If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Available Then
							' The shortcut works only when the button's permission is Available.
							' The button gets focus first, then its handler is called directly
							' with Nothing arguments, which is safe because FilterButton_Click
							' reads neither argument.
							.Fields.FilterPanelFilterButton.Select()
							.BusinessLogic.FilterButton_Click(Nothing, Nothing)
						End If
						
					ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.L Then
						'Clear Button
						If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Available Then
							' Follows the same permission gate and call pattern as Alt+F, but for
							' Clear.
							.Fields.FilterPanelClearButton.Select()
							.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
						End If
						
					End If
				End With
			Catch ex As ScreenDataException
				' Passes the message, parameter text and user message from ScreenDataException, so
				' the critical error report has more detail than for a general exception.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Runs whether or not this call threw, so an abort flag already set by earlier
				' work is also escalated here.
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
			
		End Sub
		
		''' <summary>
		''' Runs when the grid tab needs refreshing. The grid is initialised once, lazily, the first
		''' time the tab is refreshed.
		''' </summary>
		Public Sub RefreshGrids_GridTab(	ByVal sender As System.Object,
											ByVal e As System.EventArgs)
			If Not _cfg.Fields.Grid.IsInitialised Then
				_cfg.Fields.Grid.Initialise()
			End If
			
			' Reloads when the screen has not finished initialising, the grid is dirty, or the
			' cached data is no longer valid. Otherwise the existing rows are kept.
			If Not _cfg.IsInitialised OrElse
					_cfg.Fields.Grid.IsDirty OrElse
					Not Grid_DATA.IsValid Then
				_cfg.DataBinder.Refresh_Grid()
				' The grid becomes usable only after a reload. If no reload happens, the
				' dependency permission is left as it was.
				_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Available
			End If
		End Sub
		
		''' <summary>
		''' Dispatches grid button clicks by button name. Each case opens a details screen for the
		''' row's ID, and names not listed here are ignored.
		''' </summary>
		Public Sub Grid_ButtonClick(	ByVal sender As System.Object,
										ByVal buttonName As String,
										ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
			With _cfg.Fields
				Select Case buttonName
					Case "GRID_EDITPROJECTBUTTON"
						' Rows with no project ID are skipped, so nothing opens for them.
						If row.Value(TELRAREL.Main.Screens.LegacyProject.List.Fields.Grid_Columns.ProjectID) IsNot Nothing Then
							App.MainForm.OpenScreen(GetType(TelrarelProjectDetails.Configuration), New TelrarelProjectDetails.SpawnParameters() With {.ProjectID = row.Value(TELRAREL.Main.Screens.LegacyProject.List.Fields.Grid_Columns.ProjectID)}, False)
						End If
					
					Case "GRID_EDITLEGACYPROJECTBUTTON"
						' The same Nothing guard, applied to the legacy project ID column.
						If row.Value(TELRAREL.Main.Screens.LegacyProject.List.Fields.Grid_Columns.LegacyProjectID) IsNot Nothing Then
							App.MainForm.OpenScreen(GetType(TelrarelLegacyProjectDetails.Configuration), New TelrarelLegacyProjectDetails.SpawnParameters() With {.LegacyProjectID = row.Value(TELRAREL.Main.Screens.LegacyProject.List.Fields.Grid_Columns.LegacyProjectID)}, False)
						End If
				End Select
			End With
		End Sub
		
		''' <summary>
		''' Double-clicking a row acts like pressing the edit legacy project button, but only when
		''' that button would be allowed.
		''' </summary>
		Friend Sub Grid_RowDoubleClick(	ByVal sender As System.Object,
											ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
			With _cfg.Fields
				' AndAlso binds tighter than OrElse, so this reads: Available, OR (Modal AND not a
				' data action AND not modal). For example, a Modal button with IsDataAction True
				' does not open anything.
				If .Grid_Columns.EditLegacyProjectButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Available OrElse
					.Grid_Columns.EditLegacyProjectButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Modal AndAlso
					Not .Grid_Columns.EditLegacyProjectButton.IsDataAction AndAlso
					Not .Grid_Columns.EditLegacyProjectButton.ControlPermissions.IsModal Then
					Grid_ButtonClick(sender, "GRID_EDITLEGACYPROJECTBUTTON", row)
				End If
			End With
		End Sub
		
		''' <summary>
		''' Clearing the cache forces fresh data. The flag is set before Refresh, so the refresh
		''' runs with it already True.
		''' </summary>
		Public Sub FilterButton_Click(ByVal sender As System.Object,
									  ByVal e As System.EventArgs)
			With _cfg.Fields
				Grid_DATA.CacheItem = Nothing
				
				_cfg.IsFilterButtonClicked = True
				_cfg.Refresh()
			End With
		End Sub
		
		''' <summary>
		''' Resets every filter and reloads the screen with the filter-clicked flag False.
		''' </summary>
		Public Sub ClearFilterButton_Click(ByVal sender As System.Object,
										   ByVal e As System.EventArgs)
			With _cfg.Fields
				Grid_DATA.CacheItem = Nothing
				' Replaced with empty spawn parameters, so values the screen was opened with are
				' not applied again.
				_cfg.SpawnParameters = New TELRAREL.Main.Screens.LegacyProject.List.SpawnParameters()
				.FileHolderUIDFilterComboBox.SelectedValue = Nothing
				' The client ID and the selector's displayed name are cleared together, because
				' the selector button and the export treat them as a pair.
				.ClientID = Nothing
				.ClientIDFilterSelector.Value = Nothing
				.FilterTaxYearFilterComboBox.SelectedValue = Nothing
				.ProjectTypeIDFilterComboBox.SelectedValue = Nothing
				.OfficeIDFilterComboBox.SelectedValue = Nothing
				.TaxContactUIDFilterComboBox.SelectedValue = Nothing
				.AdminUIDFilterComboBox.SelectedValue = Nothing
				.ProjectComplexityIDFilterComboBox.SelectedValue = Nothing
				.LegacyProjectStatusIDFilterComboBox.SelectedValue = Nothing
				.TeamMemberUIDFilterComboBox.SelectedValue = Nothing
				' The checkbox is set to False, not Nothing, so export still reads a definite
				' value.
				.IsConvertibleFilterCheckBox.IsChecked = False
				
				_cfg.IsFilterButtonClicked = False
				_cfg.Refresh()
			End With
		End Sub
		
		''' <summary>
		''' Collapses the filter panel, then moves focus forward from the content panel's first
		''' child. That panel must therefore contain at least one control, or indexing Controls(0)
		''' fails.
		''' </summary>
		Public Sub CollapseFilterButton_Click(ByVal sender As System.Object,
											  ByVal e As System.EventArgs)
			App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
			Dim label As Control = _cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0)
			
			_cfg.SelectNextControl(label, True)
		End Sub
		
		Public Sub ExpandFilterButton_Click(ByVal sender As System.Object,
											ByVal e As System.EventArgs)
			' Expands the panel and puts focus on the first filter, so keyboard users land in the
			' panel they just opened.
			App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
			_cfg.SelectFirstFilter()
		End Sub
		
		Public Sub ClientIDFilterSelector_Button_Click(	ByVal sender As System.Object,
														ByVal e As System.EventArgs)
			With _cfg.Fields
				' Opens the client selector as a dialog with no client preselected.
				Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(TelrarelClientSelector.Configuration), New TelrarelClientSelector.SpawnParameters() With {.ClientID = Nothing})
				
				' Any result other than Cancel copies both the ID and the display name. Cancel
				' leaves the current client filter unchanged.
				If result.Result <> DialogResult.Cancel Then
					Dim resultFields As TelrarelClientSelector.Fields = result.Fields
					.ClientID = resultFields.ClientID
					.ClientIDFilterSelector.Value = resultFields.ClientName
				End If
			End With
		End Sub
		
		''' <summary>
		''' This and the nine handlers below run the same steps. The Filter button's modal
		''' permission tracks Filters_IsValid, the stale cache is dropped, and state is recomputed.
		''' </summary>
		Public Sub FileHolderUIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object,
																	ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Available
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If
					
					' With the cache gone, GetState reports no grid data, so RefreshState disables
					' export until the user filters again.
					Grid_DATA.CacheItem = Nothing
					
					' Skipped before initialisation, so filter values set while the screen loads
					' leave the flag and the content panel alone.
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
					
					' Called last, so the permissions it applies see the cleared cache.
					RefreshState()
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Same escalation as in KeyDown: an abort set here or earlier ends in the main
				' form's critical error handling.
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		
		''' <summary>
		''' Reacts to a change in the client selector's text rather than a selected value, but
		''' otherwise runs the same steps as the combo box handlers.
		''' </summary>
		Public Sub ClientIDFilterSelector_TextChanged(ByVal sender As System.Object,
													  ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Available
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If
					
					' Results filtered by the previous client are dropped as soon as the text
					' changes.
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
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		
		''' <summary>
		''' Tax year filter change. Same validity check, cache drop and state refresh as the
		''' handlers above.
		''' </summary>
		Public Sub FilterTaxYearFilterComboBox_SelectedValueChanged(ByVal sender As System.Object,
																	ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Available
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
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		
		''' <summary>
		''' Project type filter change. Same steps.
		''' </summary>
		Public Sub ProjectTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object,
																	ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Available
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
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		
		''' <summary>
		''' Office filter change. Same steps.
		''' </summary>
		Public Sub OfficeIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object,
															   ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Available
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
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		
		''' <summary>
		''' Tax contact filter change. Same steps.
		''' </summary>
		Public Sub TaxContactUIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object,
																	ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Available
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
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		
		''' <summary>
		''' Admin filter change. Same steps.
		''' </summary>
		Public Sub AdminUIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object,
															   ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Available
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
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		
		''' <summary>
		''' Project complexity filter change. Same steps.
		''' </summary>
		Public Sub ProjectComplexityIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object,
																		  ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Available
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
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		
		''' <summary>
		''' Legacy project status filter change. Same steps.
		''' </summary>
		Public Sub LegacyProjectStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object,
																			ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Available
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
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		
		''' <summary>
		''' Team member filter change. Same steps.
		''' </summary>
		Public Sub TeamMemberUIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object,
																	ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Available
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
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		
		''' <summary>
		''' Fires on the checkbox toggle rather than a value change. The steps are otherwise
		''' identical, so toggling convertible-only also hides the results until Filter is pressed.
		''' </summary>
		Public Sub IsConvertibleFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object,
																  ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Available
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
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		
		''' <summary>
		''' HasNoGridData is True when there is no cache item or its data is empty. For example,
		''' right after any filter change the cache is Nothing, which gives True.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields
				Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
			End With
		End Function
		
		''' <summary>
		''' Recomputes CurrentState and reapplies permissions for the grid tab and the export
		''' button.
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields
					_currentState = GetState()
					' Reset comes first, so a Disabled state left by an earlier call is cleared
					' when data is now present.
					.GridTab.ControlPermissions.ResetState()
					.ExportReportButton.ControlPermissions.ResetState()
					
					' Export is disabled only when there is no data. Otherwise it keeps whatever
					' permission the reset restored.
					If _currentState.HasNoGridData Then
						.ExportReportButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If
					.ExportReportButton.ControlPermissions.ApplyPermissionType()
					
					' The grid tab has no state rule of its own here; it is reset and reapplied so
					' it follows its other permission layers.
					.GridTab.ControlPermissions.ApplyPermissionType()
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		
	End Class
End Namespace
