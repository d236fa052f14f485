' Handles the user actions of a team member details screen: grid row selection, keyboard
' shortcuts, filter changes, and save and cancel. Every handler works through the Configuration
' given to the constructor, which holds the fields, the data binder, the flags and Refresh. Grid
' edits, selection changes and save outcomes end in Main_RefreshControlPermissions, which works
' out whether the screen is dirty and then enables or hides save, cancel, the filters and the main
' form's menus. Filter changes drop the Grid_DATA cache and hide the content until the filter
' button calls Refresh. KeyDown and the combo handlers route any exception into SetAbortAndClose,
' and their Finally blocks report a critical error whenever the abort flag is set.
Namespace DBUser_TeamMember.Details
Public Class BusinessLogic

#Region " Private Members "

	''' <summary>
	''' The shared screen configuration. Apart from _isModal it is the only state this class holds,
	''' and every handler reaches fields, data and flags through it.
	''' </summary>
	Private ReadOnly _cfg As Configuration

#End Region

	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

#Region " Main Public Methods "

	''' <summary>
	''' Marks every row as both selected and changed. With a non-empty table the HASCHANGED filter
	''' always finds rows, so the grid becomes dirty and the permissions are recalculated, which
	''' shows save and cancel.
	''' </summary>
	Public Sub Main_SelectAllButton_Click(sender As Object, e As EventArgs)
		Dim screenFields As Fields = _cfg.Fields

		RalnoRo.WinForms.Helpers.MousePointerHelper.ShowUIHourGlass()

		' When IsNotEmpty fails, neither IsDirty nor the permissions are touched, but the
		' hourglass is still hidden afterwards.
		If TELRAREL.Common.Helpers.GeneralHelpers.IsNotEmpty(screenFields.Grid.Data) Then
			For Each r As DataRow In screenFields.Grid.Data.Rows
				r.SetField(Of Boolean)(Fields.Grid_Columns.IsSelected.ColumnName, True)
				r.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, True)
			Next

			If TELRAREL.Common.Helpers.GeneralHelpers.Filter(screenFields.Grid.Data, Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, True).Rows.Count > 0 Then
				screenFields.Grid.IsDirty = True
				_cfg.BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.GridChange, screenFields.Grid.Name)
			End If
		End If

		RalnoRo.WinForms.Helpers.MousePointerHelper.HideUIHourGlass()
	End Sub

	''' <summary>
	''' Mirror of select all. It clears both flags and always sets the grid clean, so the grid no
	''' longer keeps save and cancel shown. DataBinder.IsDirty can still keep the screen dirty.
	''' </summary>
	Public Sub Main_DeselectAllButton_Click(sender As Object, e As EventArgs)
		Dim screenFields As Fields = _cfg.Fields

		RalnoRo.WinForms.Helpers.MousePointerHelper.ShowUIHourGlass()

		If TELRAREL.Common.Helpers.GeneralHelpers.IsNotEmpty(screenFields.Grid.Data) Then
			For Each r As DataRow In screenFields.Grid.Data.Rows
				r.SetField(Of Boolean)(Fields.Grid_Columns.IsSelected.ColumnName, False)
				r.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, False)
			Next

			screenFields.Grid.IsDirty = False
			_cfg.BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.GridChange, screenFields.Grid.Name)
		End If
		RalnoRo.WinForms.Helpers.MousePointerHelper.HideUIHourGlass()
	End Sub

#End Region

#Region " KeyDown Events "

	''' <summary>
	''' The branches are exclusive and the first match wins. F12 and F11 only move focus to the save
	''' or cancel button. Alt+S and Alt+C also run the click handler, but only when that button's
	''' current permission is Enabled and the Main tab is selected.
	''' </summary>
	Public Sub KeyDown(e As KeyEventArgs)

		Try
			With _cfg
				'--------------'
				'F12 - Save   .
				'--------------'
				If e.KeyCode = Keys.F12 Then
					If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainSaveButton.Select()

					'--------------'
					'ALT+S - Save '
					'--------------'
				ElseIf e.Alt And e.KeyCode = Keys.S Then
					' This check follows what Main_RefreshControlPermissions set, so Alt+S cannot
					' save while the button is hidden, for example when the grid is invalid or
					' nothing is dirty.
					If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
						.Fields.MainSaveButton.Select()
						.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If

					'---------------'
					'F11 - Cancel  .
					'---------------'
				ElseIf e.KeyCode = Keys.F11 Then
					If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainCancelButton.Select()

					'---------------'
					'ALT+C - Cancel'
					'---------------'
				ElseIf e.Alt And e.KeyCode = Keys.C Then
					If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
						.Fields.MainCancelButton.Select()
						.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If

					'----------------'
					'F4 Toggle Panel '
					'----------------'
				ElseIf e.KeyCode = Keys.F4 Then
					' A zero-width filter panel column means the panel is collapsed, so F4
					' highlights the expand button; at any other width it highlights the collapse
					' button.
					If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
						_cfg.Fields.FilterPanelExpandButton.Highlight()
					Else
						_cfg.Fields.FilterPanelCollapseButton.Highlight()
					End If

					'----------------'
					'ALT+F - Filter  '
					'----------------'
				ElseIf e.Alt And e.KeyCode = Keys.F Then
					If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
						.Fields.FilterPanelFilterButton.Select()
						.BusinessLogic.FilterButton_Click(Nothing, Nothing)
					End If

					'----------------------'
					'ALT+L - ClearFilters  '
					'----------------------'
				ElseIf e.Alt And e.KeyCode = Keys.L Then
					If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
						.Fields.FilterPanelClearButton.Select()
						.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
					End If
				End If

			End With

		Catch expt As TELRAREL.Common.Structures.ScreenDataException
			' A ScreenDataException passes on its parameter text and user message, while any other
			' exception passes only itself. Either way, Finally then raises the critical error
			' screen.
			_cfg.SetAbortAndClose(expt, expt.Message, expt.ParameterText, expt.UserErrorMessage)
		Catch expt As Exception
			_cfg.SetAbortAndClose(expt)
		Finally
			If _cfg.IsAbortAndClose Then
				My.Forms.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

#End Region

#Region " Tab Change Events "

	''' <summary>
	''' The grid is initialised on the first visit to the tab. Data is reloaded when the screen is
	''' not yet initialised, when the grid holds edits, or when the Grid_DATA cache reports itself
	''' not valid. After a reload the grid's dependency permission is enabled.
	''' </summary>
	Public Sub RefreshGrids_MainTab(ByVal sender As Object, ByVal e As EventArgs)
		If Not _cfg.Fields.Grid.IsInitialised Then
			_cfg.Fields.Grid.Initialise()
		End If

		If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
			_cfg.DataBinder.Refresh_Grid()
			_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
		End If
	End Sub

#End Region

#Region " Grid Events "

	Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
		' The row's ISVALID flag is recalculated before the permissions are refreshed, so
		' Grid_IsValid reads the current value. Grid_RowIsValid returns True for any row that is
		' not Nothing.
		If row IsNot Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
		Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.GridChange, _cfg.Fields.Grid.Name)
	End Sub

	''' <summary>
	''' Grid_GridChanged refreshes the permissions before the selection flags below change.
	''' Unticking IsSelected clears HASCHANGED, and editing any other column ticks IsSelected.
	''' </summary>
	Public Sub Grid_CellValueChanged(ByVal sender As Object, ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

		With _cfg.Fields
			Grid_GridChanged(sender, row)

			If column Is Fields.Grid_Columns.IsSelected Then
				'------------'
				'Deselection.'
				'------------'
				If row.Value(Fields.Grid_Columns.IsSelected) = False Then
					row.Value(Fields.Grid_Columns.COLUMN_HASCHANGED) = False
				End If
			Else
				'----------'
				'Selection.'
				'----------'
				row.Value(Fields.Grid_Columns.IsSelected) = True
			End If

			' For example, when the user unticks the last selected row, the filter is empty, so
			' the grid is marked clean and the permissions are refreshed again. This hides save
			' and cancel unless DataBinder is still dirty.
			If TELRAREL.Common.Helpers.GeneralHelpers.IsEmpty(TELRAREL.Common.Helpers.GeneralHelpers.Filter(.Grid.Data, Fields.Grid_Columns.IsSelected.ColumnName, True)) Then
				.Grid.IsDirty = False
				_cfg.BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.GridChange, .Grid.Name)
			End If

		End With
	End Sub

	''' <summary>
	''' Only the error button cell of a row whose error flag is set reacts. It shows the stored
	''' error text, or a fallback message when that text is empty.
	''' </summary>
	Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
		With _cfg.Fields
			If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
				If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT), False)
				Else
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
				End If
			End If
		End With
	End Sub

#End Region

#Region " Filter Events "

	''' <summary>
	''' Drops the cached grid data and records that the filter was applied. Both happen before
	''' Refresh so that the rebuild sees them.
	''' </summary>
	Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		With _cfg.Fields
			Grid_DATA.CacheItem = Nothing
			_cfg.IsFilterButtonClicked = True
			_cfg.Refresh()
		End With
	End Sub

	''' <summary>
	''' Resets the spawn parameters and all four filter combos to no selection, and clears the
	''' filter-applied flag before refreshing.
	''' </summary>
	Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		With _cfg.Fields
			Grid_DATA.CacheItem = Nothing
			_cfg.SpawnParameters = New SpawnParameters
			.TeamMemberUIDFilterComboBox.SelectedValue = Nothing
			.NewLeaveApproverUIDFilterComboBox.SelectedValue = Nothing
			.NewAlternativeLeaveApproverUIDFilterComboBox.SelectedValue = Nothing
			.NewCoachUIDFilterComboBox.SelectedValue = Nothing
			_cfg.IsFilterButtonClicked = False
			_cfg.Refresh()
		End With
	End Sub

	Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
		' Focus moves to the first child of the content panel. DirectCast throws if that panel is
		' not a TableLayoutPanel.
		_cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

	End Sub

	Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
		_cfg.SelectFirstFilter()

	End Sub

	''' <summary>
	''' The filter button stays shown only while Filters_IsValid holds. Once the screen is
	''' initialised, any change hides the content and clears the filter-applied flag, so results are
	''' not shown for filters that were never applied. Changes made before initialisation leave the
	''' content as it is.
	''' </summary>
	Public Sub TeamMemberUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				End If

				Grid_DATA.CacheItem = Nothing

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With

		Catch expt As TELRAREL.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(expt, expt.Message, expt.ParameterText, expt.UserErrorMessage)
		Catch expt As Exception
			_cfg.SetAbortAndClose(expt)
		Finally
			If _cfg.IsAbortAndClose Then
				My.Forms.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Same steps as the team member combo handler, for the leave approver filter.
	''' </summary>
	Public Sub NewLeaveApproverUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				End If

				Grid_DATA.CacheItem = Nothing

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With

		Catch expt As TELRAREL.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(expt, expt.Message, expt.ParameterText, expt.UserErrorMessage)
		Catch expt As Exception
			_cfg.SetAbortAndClose(expt)
		Finally
			If _cfg.IsAbortAndClose Then
				My.Forms.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Same steps as the team member combo handler, for the alternative leave approver filter.
	''' </summary>
	Public Sub NewAlternativeLeaveApproverUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				End If

				Grid_DATA.CacheItem = Nothing

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With

		Catch expt As TELRAREL.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(expt, expt.Message, expt.ParameterText, expt.UserErrorMessage)
		Catch expt As Exception
			_cfg.SetAbortAndClose(expt)
		Finally
			If _cfg.IsAbortAndClose Then
				My.Forms.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Same steps as the team member combo handler, for the coach filter.
	''' </summary>
	Public Sub NewCoachUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
				End If

				Grid_DATA.CacheItem = Nothing

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With

		Catch expt As TELRAREL.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(expt, expt.Message, expt.ParameterText, expt.UserErrorMessage)
		Catch expt As Exception
			_cfg.SetAbortAndClose(expt)
		Finally
			If _cfg.IsAbortAndClose Then
				My.Forms.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

#End Region

#Region " PermissionType Changing Routines "

	''' <summary>
	''' The last dirty state pushed to the main form's IsModal. It starts False, so a first refresh
	''' on a clean screen skips the modal block.
	''' </summary>
	Private _isModal As Boolean

	''' <summary>
	''' The screen counts as dirty when either DataBinder or the grid is dirty. Save is shown only
	''' when the screen is dirty and Grid_IsValid passes; cancel is shown whenever the screen is
	''' dirty. The grid then applies its own permission type.
	''' </summary>
	Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

		With _cfg.Fields
			'ModalPermissionTypes
			Dim modal As RalnoRo.WinForms.Security.PermissionType
			Dim modalButton As RalnoRo.WinForms.Security.PermissionType
			Dim isDirty = _cfg.DataBinder.IsDirty
			If _cfg.Fields.Grid.IsDirty Then
				isDirty = True
			End If

			Dim gridIsValid = True

			If Not Grid_IsValid() Then
				gridIsValid = False
			End If

			'-------------------------------------------------------------------------------------------'
			'ModalPermissionType - The modalPermissionType is set only when the IsModal value changes. .
			'-------------------------------------------------------------------------------------------'
			If isDirty <> _isModal Then
				' The modal block runs only when the dirty state changes. For example, the first
				' edit flips it from False to True: other windows, the menus and the filter combos
				' are disabled, and the filter and clear buttons are hidden, leaving only save or
				' cancel. A later refresh that is still dirty skips this block.
				_isModal = isDirty
				RalnoRo.WinForms.Base.App.MainForm.IsModal = isDirty

				If isDirty Then
					modal = RalnoRo.WinForms.Security.PermissionType.Disabled
					modalButton = RalnoRo.WinForms.Security.PermissionType.Hidden
				Else
					modal = RalnoRo.WinForms.Security.PermissionType.Enabled
					modalButton = RalnoRo.WinForms.Security.PermissionType.Enabled
				End If

				RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(modal)
				RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modal
				RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modal

				.TeamMemberUIDFilterComboBox.ControlPermissions.ModalPermissionType = modal
				.NewLeaveApproverUIDFilterComboBox.ControlPermissions.ModalPermissionType = modal
				.NewAlternativeLeaveApproverUIDFilterComboBox.ControlPermissions.ModalPermissionType = modal
				.NewCoachUIDFilterComboBox.ControlPermissions.ModalPermissionType = modal
				.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = modalButton
				.FilterPanelClearButton.ControlPermissions.ModalPermissionType = modalButton

			End If
			'-------------------------------------------------------------------------------------------'
			' SAVE & CANCEL buttons ModalPermissionType - set according to the isDirty value
			'-------------------------------------------------------------------------------------------'

			'Save button
			If isDirty AndAlso gridIsValid <> False Then
				.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
			Else
				.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
			End If

			'Cancel button
			If isDirty Then
				.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
			Else
				.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
			End If

			'call the grid's ApplyPermissionType method
			.Grid.ApplyPermissionType()
		End With
	End Sub

#End Region

#Region " Validation Methods "

	Public Function Grid_IsValid() As Boolean
		Dim screenFields As Fields = _cfg.Fields

		' A hidden grid or a grid with no data counts as valid.
		If screenFields.Grid.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden OrElse screenFields.Grid.Data Is Nothing Then
			Return True
		End If

		' Every row must hold a non-null ISVALID, since .Value is read. A single False makes the
		' grid invalid.
		Dim hasError As Boolean = (From row As DataRow In screenFields.Grid.Data Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName).Value).Any()
		Dim currentRow As RalnoRo.WinForms.Controls.Grids.GridRow = screenFields.Grid.CurrentRow(True)

		' When all rows pass and the grid is dirty, the current row's check decides the result.
		If Not hasError AndAlso screenFields.Grid.IsDirty AndAlso currentRow IsNot Nothing Then
			Return Grid_RowIsValid(currentRow)
		End If

		Return Not hasError
	End Function

	Public Function Grid_RowIsValid(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean
		Dim screenFields As Fields = _cfg.Fields

		' Only Nothing is rejected; every real row passes.
		If row Is Nothing Then Return False

		Return True
	End Function

#End Region

#Region " Save/Cancel Methods "

	Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
		Dim gridSaveIsSuccess As Boolean = True
		Dim gridSaveIsValid As Boolean = True

		With _cfg.Fields
			' The grid save runs whenever the save button is Enabled, because gridSaveIsSuccess
			' starts True and is never changed here.
			If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
				If gridSaveIsSuccess Then
					If gridSaveIsValid Then gridSaveIsValid = _cfg.DataBinder.Grid_Save()
					Dim ip As Boolean = .Grid.IsPartialSuccess
					If .Grid.HasError Then
						' For example, an ErrorCount of 2 produces "2 record(s) could not be
						' saved...", which is kept on the grid for the message box below.
						.Grid.SaveErrorMessage = $"{ .Grid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
					Else
						.Grid.SaveErrorMessage = Nothing
					End If
				End If

				If gridSaveIsSuccess And gridSaveIsValid Then
					' A full save refreshes the whole screen. A failed save reloads only the grid
					' and shows the stored message if rows failed.
					_cfg.Refresh()
				ElseIf gridSaveIsSuccess Then
					_cfg.DataBinder.Refresh_Grid()
					If .Grid.HasError Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
				End If

			End If
		End With
	End Sub

	Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		With _cfg.Fields
			' Cancel only rebuilds the screen through Refresh, which reloads its state.
			_cfg.Refresh()
		End With
	End Sub

#End Region

#Region " Other Events "

	Friend Sub Grid_Leave(sender As Object, e As EventArgs)
		Dim screenFields As Fields = _cfg.Fields

		' When focus leaves an invalid grid whose current row is new, that row is deleted. Because
		' Grid_RowIsValid rejects only Nothing, this happens when some row's ISVALID flag is
		' False.
		If Not Grid_IsValid() AndAlso screenFields.Grid.CurrentRow(False) IsNot Nothing AndAlso screenFields.Grid.CurrentRow(False).IsNewRow Then
			screenFields.Grid.DeleteCurrentRow()
		End If
	End Sub

#End Region

End Class

End Namespace
