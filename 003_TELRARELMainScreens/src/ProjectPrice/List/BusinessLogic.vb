' Runs the user actions of a project price list screen: the filter combos and buttons, keyboard
' shortcuts, grid edits, Save and Cancel, and the Excel export. Every control and the DataBinder
' are reached through the Fields of one shared Configuration. A filter change clears
' Grid_DATA.CacheItem and hides the content until Filter is clicked, after which
' Configuration.Refresh reloads the screen. A grid edit goes through Grid_GridChanged, which
' stores the row's validity in COLUMN_ISVALID and then recomputes permissions, so Grid_IsValid can
' read those flags back. Exceptions in the handlers go to SetAbortAndClose, and once the abort
' flag is set, MainForm.ScreenCriticalError closes the screen.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.Reporting.Helpers
Imports TELRAREL.Common.Reports.ProjectPrice.Excel
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Helpers.FilterAutoPopulateHelper
Imports TELRAREL.Common.Helpers.GeneralHelpers


Namespace ProjectPrice.List
	''' <summary>
	''' Keeps only three pieces of state: the Configuration, the last computed State and the last
	''' applied dirty flag. Everything else is read from the Configuration on each call.
	''' </summary>
	Public Class BusinessLogic
		''' <summary>
		''' Set once in the constructor. It supplies Fields, the DataBinder and the screen flags
		''' IsInitialised, IsFilterButtonClicked and IsAbortAndClose.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

#Region " States "

		''' <summary>
		''' Recomputed only by RefreshState, and exposed read-only through CurrentState.
		''' </summary>
		Private _currentState As State
		Friend ReadOnly Property CurrentState() As State
			Get
				Return _currentState
			End Get
		End Property

		Protected Function GetState() As State
			Dim f As Fields = _cfg.Fields

			' The single flag is true when there is no cached grid result or the cached data is
			' empty. For example, it is true right after any filter change, because those handlers
			' set Grid_DATA.CacheItem to Nothing.
			Return New State(Grid_DATA.CacheItem Is Nothing OrElse IsEmpty(Grid_DATA.CacheItem.Data))
		End Function

		''' <summary>
		''' The dirty flag that Grid_RefreshControlPermissions last applied. The modal lock-down and
		''' its reversal run only when dirtiness flips, not on every grid change. It starts False,
		''' so a clean screen applies nothing on the first call.
		''' </summary>
		Private gridIsDirtyLastValue As Boolean

#End Region

#Region " Report Methods "

		Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
			Dim f As Fields = _cfg.Fields
			Dim RH As ReportHelper

			Try
				' The report is built from the four filter values currently selected, not from the
				' rows shown in the grid.
				RH = New ReportHelper(New Report(f.CalendarYearFilterComboBox.SelectedValue, f.ProjectTypeIDFilterComboBox.SelectedValue, f.ProjectComplexityIDFilterComboBox.SelectedValue, f.CurrencyIDFilterComboBox.SelectedValue))
				If RH.OpenAsExcel = False Then
					MessageBoxHelper.ShowOK(RH.ErrorMessage)
				End If
			Catch cacheItemException As CacheItemException
				MainForm.LogCustomMethodException(cacheItemException)
				MessageBoxHelper.ShowOK(cacheItemException.UserErrorMessage)
			Catch ex As Exception
				MainForm.LogCustomMethodException(ex)
				MessageBoxHelper.ShowOK(String.Format("{0} exporting the report:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message))
			End Try
		End Sub

#End Region

#Region " Key Down "

		Public Sub KeyDown(e As KeyEventArgs)
			Try
				With _cfg
					' F12 and F11 only move focus to Save or Cancel. Alt+S and Alt+C also run the
					' click handler, but only when that button is writable and the Grid tab is
					' selected.
					If e.KeyCode = Keys.F12 Then
						Select Case .Fields.Tabs.SelectedTab
							Case "Grid"
								_cfg.Fields.GridSaveButton.Select()
						End Select
					ElseIf e.Alt And e.KeyCode = Keys.S Then
						If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
							If .Fields.Tabs.SelectedTab = "Grid" Then
								.Fields.GridSaveButton.Select()
								.BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
							End If
						End If
					ElseIf e.KeyCode = Keys.F11 Then
						Select Case .Fields.Tabs.SelectedTab
							Case "Grid"
								_cfg.Fields.GridCancelButton.Select()
						End Select
					ElseIf e.Alt And e.KeyCode = Keys.C Then
						If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
							If .Fields.Tabs.SelectedTab = "Grid" Then
								.Fields.GridCancelButton.Select()
								.BusinessLogic.CancelButton_Click(Nothing, Nothing)
							End If
						End If
					ElseIf e.KeyCode = Keys.F4 Then
						' A zero-width expanded filter column means the panel is collapsed, so the
						' Expand button is highlighted; otherwise the Collapse button is.
						If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
							_cfg.Fields.FilterPanelExpandButton.Highlight()
						Else
							_cfg.Fields.FilterPanelCollapseButton.Highlight()
						End If
					ElseIf e.Alt And e.KeyCode = Keys.F Then
						' Alt+F and Alt+L check the button permission before calling the handler,
						' and each handler checks it again itself.
						If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
							.Fields.FilterPanelFilterButton.Select()
							.BusinessLogic.FilterButton_Click(Nothing, Nothing)
						End If
					ElseIf e.Alt And e.KeyCode = Keys.L Then
						If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
							.Fields.FilterPanelClearButton.Select()
							.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
						End If
					End If
				End With
			Catch scrDataException As ScreenDataException
				' Any failure while handling a key marks the screen for abort, and the Finally
				' block then closes it.
				_cfg.SetAbortAndClose(sda:=scrDataException,
										errorMessage:=scrDataException.Message,
										parameterText:=scrDataException.ParameterText,
										userErrorMessage:=scrDataException.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(sda:=ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#End Region

#Region " Refresh Grids "

		Public Sub RefreshGrids_GridTab(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)
			' The grid is initialised lazily on first use.
			If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
			' The grid is reloaded when the screen is not yet initialised, the grid has edits, or
			' the cached grid data is not valid. Otherwise the current contents are kept.
			If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
				_cfg.DataBinder.Refresh_Grid()
				' Only after a reload is the grid allowed to be writable through its dependency
				' permission.
				_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Write
			End If
		End Sub

#End Region


#Region " Grid Control Events "

		Public Sub Grid_GridChanged(sender As Object, row As GridRow)
			' The row's validity is stored in its COLUMN_ISVALID cell so Grid_IsValid can scan
			' every row without revalidating each one. A Nothing row skips this step but still
			' triggers the permission refresh.
			If Not row Is Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
			Grid_RefreshControlPermissions(UserInteractionType.GridChanged, _cfg.Fields.Grid.Name)
		End Sub

		Public Sub Grid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
			Dim f As Fields = _cfg.Fields
			' Only the ProjectTypeID editor is touched, and only on rows without a ProjectPriceID.
			' For those rows the project type list is fetched again and rebound. A failed fetch
			' throws ScreenDataException to the caller.
			If column.ColumnName = Fields.Grid_Columns.ProjectTypeID.ColumnName Then
				If row.Value(Fields.Grid_Columns.ProjectPriceID) Is Nothing Then
					Dim ci As CacheItem = DataLayer.ProjectType_SimpleList.Get(True)
					If Not ci.Success Then
						Throw New ScreenDataException(ci)
					Else
						f.Grid.RebindCombo(ci.Data)
					End If
				End If
			End If
		End Sub

		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
			Dim f As Fields = _cfg.Fields
			Select Case buttonName
				Case "GRID_DELETEBUTTON"
					' A row that was not added in this session but has a Nothing ProjectPriceID is
					' refused. DBNull is not Nothing, so such a row falls through to the next
					' branch instead.
					If Not f.Grid.CurrentRow(False).IsAdded AndAlso f.Grid.CurrentRow(False).Value(Fields.Grid_Columns.ProjectPriceID) Is Nothing Then
						MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
						Return
					Else
						' A row with no ProjectPriceID is removed from the grid outright. A row
						' that has an ID only has COLUMN_ISDELETED toggled, so a second click
						' undoes the first.
						If f.Grid.CurrentRow(False).Value(Fields.Grid_Columns.ProjectPriceID) Is Nothing OrElse f.Grid.CurrentRow(False).Value(Fields.Grid_Columns.ProjectPriceID) Is DBNull.Value Then
							f.Grid.DeleteCurrentRow()
						Else
							f.Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not f.Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
						End If
					End If
					f.Grid.RepaintCurrentRow()
					' Marking the grid dirty and rerunning Grid_GridChanged makes the Save and
					' Cancel permissions follow the deletion.
					f.Grid.IsDirty = True
					Me.Grid_GridChanged(f.Grid, f.Grid.CurrentRow(False))
			End Select
		End Sub

		Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
			Dim f As Fields = _cfg.Fields
			' Only a click on the error button column of a row whose error flag is set shows
			' anything. An empty error text gets a fallback message.
			If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
				If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
					MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)))
				Else
					MessageBoxHelper.ShowOK("The error message could not be retrieved")
				End If
			End If
		End Sub

#End Region


#Region " Filter Control Events "

		Public Sub FilterButton_Click(sender As Object, e As EventArgs)
			Dim f As Fields = _cfg.Fields
			' Filter is read-only while the grid holds unsaved edits or the filters are not valid. A
			' read-only button still takes a click, which then reloads nothing, as Alt+F.
			If f.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType <> PermissionType.Write Then Return

			' Force refresh
			Grid_DATA.CacheItem = Nothing

			' Set before Refresh so the reload runs with the filters marked as confirmed. Combined
			' with the cleared cache, this forces data to be fetched for the current filter
			' values.
			_cfg.IsFilterButtonClicked = True

			_cfg.Refresh()

		End Sub

		Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
			Dim f As Fields = _cfg.Fields
			' Clear is read-only while the grid holds unsaved edits. A read-only button still takes a
			' click, which then clears nothing, as Alt+L.
			If f.FilterPanelClearButton.ControlPermissions.CurrentPermissionType <> PermissionType.Write Then Return

			' Cache - clear
			Grid_DATA.CacheItem = Nothing

			' Spawn Parameters
			_cfg.SpawnParameters = New SpawnParameters

			' UI Fields
			f.CalendarYearFilterComboBox.SelectedValue = Nothing
			' All four filters are emptied together with the spawn parameters, so no earlier
			' selection carries into the next Refresh.
			f.ProjectTypeIDFilterComboBox.SelectedValue = Nothing
			f.ProjectComplexityIDFilterComboBox.SelectedValue = Nothing
			f.CurrencyIDFilterComboBox.SelectedValue = Nothing

			' Refresh the data, user has to select new filters, hit filter
			_cfg.IsFilterButtonClicked = False

			_cfg.Refresh()
		End Sub

		''' <summary>
		''' After collapsing, focus moves to the control that follows the first child of the content
		''' panel.
		''' </summary>
		Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
			App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
			_cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
		End Sub

		Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
			App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
			' After expanding, focus goes to the first filter so typing continues there.
			_cfg.SelectFirstFilter()
		End Sub


		Public Sub CalendarYearFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				Dim f As Fields = _cfg.Fields

				' Filter becomes writable only when DataBinder.Filters_IsValid accepts the current
				' combination. The other three combo handlers repeat this same check.
				If _cfg.DataBinder.Filters_IsValid Then
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
				Else
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Read
				End If

				' Only the calendar year is pushed into FilterAutoPopulateHelper. The other three
				' filter handlers do not do this.
				FilterAutoPopulateHelper.CalendarYear = f.CalendarYearFilterComboBox.SelectedValue

				' Dropping the cache makes the grid stale as soon as any filter moves.
				' RefreshState then sees no grid data and sets Export to read-only.
				Grid_DATA.CacheItem = Nothing

				' During initial setup the content stays as it is. After setup, a filter change
				' hides the content and requires Filter to be clicked again.
				If Me._cfg.IsInitialised Then
					Me._cfg.IsFilterButtonClicked = False
					Me._cfg.SetContentPanelVisibility(False)
				End If

				RefreshState()
			Catch scrDataException As ScreenDataException
				_cfg.SetAbortAndClose(sda:=scrDataException,
										errorMessage:=scrDataException.Message,
										parameterText:=scrDataException.ParameterText,
										userErrorMessage:=scrDataException.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(sda:=ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Follows the same steps as the calendar year handler, except that it does not update
		''' FilterAutoPopulateHelper.
		''' </summary>
		Public Sub ProjectTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				Dim f As Fields = _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
				Else
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Read
				End If


				Grid_DATA.CacheItem = Nothing

				If Me._cfg.IsInitialised Then
					Me._cfg.IsFilterButtonClicked = False
					Me._cfg.SetContentPanelVisibility(False)
				End If

				RefreshState()
			Catch scrDataException As ScreenDataException
				_cfg.SetAbortAndClose(sda:=scrDataException,
										errorMessage:=scrDataException.Message,
										parameterText:=scrDataException.ParameterText,
										userErrorMessage:=scrDataException.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(sda:=ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Follows the same steps as the calendar year handler, except that it does not update
		''' FilterAutoPopulateHelper.
		''' </summary>
		Public Sub ProjectComplexityIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				Dim f As Fields = _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
				Else
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Read
				End If


				Grid_DATA.CacheItem = Nothing

				If Me._cfg.IsInitialised Then
					Me._cfg.IsFilterButtonClicked = False
					Me._cfg.SetContentPanelVisibility(False)
				End If

				RefreshState()
			Catch scrDataException As ScreenDataException
				_cfg.SetAbortAndClose(sda:=scrDataException,
										errorMessage:=scrDataException.Message,
										parameterText:=scrDataException.ParameterText,
										userErrorMessage:=scrDataException.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(sda:=ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Follows the same steps as the calendar year handler, except that it does not update
		''' FilterAutoPopulateHelper.
		''' </summary>
		Public Sub CurrencyIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				Dim f As Fields = _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
				Else
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Read
				End If


				Grid_DATA.CacheItem = Nothing

				If Me._cfg.IsInitialised Then
					Me._cfg.IsFilterButtonClicked = False
					Me._cfg.SetContentPanelVisibility(False)
				End If

				RefreshState()
			Catch scrDataException As ScreenDataException
				_cfg.SetAbortAndClose(sda:=scrDataException,
										errorMessage:=scrDataException.Message,
										parameterText:=scrDataException.ParameterText,
										userErrorMessage:=scrDataException.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(sda:=ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#End Region


#Region " Formatting and Validation "

		Public Sub Grid_RefreshControlPermissions(Optional userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional gridName As String = Nothing)
			Dim f As Fields = _cfg.Fields
			Dim dataIsDirty As Boolean = _cfg.DataBinder.IsDirty
			' The data counts as dirty when either the DataBinder or the grid reports unsaved
			' changes.
			If _cfg.Fields.Grid.IsDirty Then dataIsDirty = True
			Dim gridIsDirty As Boolean = True

			' Despite its name, gridIsDirty ends up holding whether Grid_IsValid passed.
			If Not Grid_IsValid() Then
				gridIsDirty = False
			End If

			If dataIsDirty <> gridIsDirtyLastValue Then
				gridIsDirtyLastValue = dataIsDirty
				App.MainForm.IsModal = dataIsDirty
				Dim modalPermissionType As PermissionType
				Dim modalPermissionType_Constrained As PermissionType
				' While dirty, the main form goes modal: other windows, both menus and the four
				' filter combos are set to Ignore, and Filter, Clear and Export are set to Read.
				' When clean, all of them return to Write.
				If dataIsDirty Then
					modalPermissionType = PermissionType.Ignore
					modalPermissionType_Constrained = PermissionType.Read
				Else
					modalPermissionType = PermissionType.Write
					modalPermissionType_Constrained = PermissionType.Write
				End If
				App.MainForm.SetNonActiveWindows(modalPermissionType)
				App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
				App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
				f.CalendarYearFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
				f.ProjectTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
				f.ProjectComplexityIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
				f.CurrencyIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType

				f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = modalPermissionType_Constrained
				f.FilterPanelClearButton.ControlPermissions.ModalPermissionType = modalPermissionType_Constrained
				f.ExportReportButton.ControlPermissions.ModalPermissionType = modalPermissionType_Constrained
			End If

			' Save is writable only when there are changes and every row is valid. For example, an
			' edited row with an empty StandardPrice leaves Save read-only but Cancel writable.
			If dataIsDirty AndAlso gridIsDirty Then
				f.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Write
			Else
				f.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Read
			End If

			If dataIsDirty Then
				f.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Write
			Else
				f.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Read
			End If

			f.Grid.ApplyPermissionType()

		End Sub

		Public Function Grid_IsValid() As Boolean
			Dim returnFalse As Boolean = False
			Dim f As Fields = _cfg.Fields

			' A read-only grid or a grid without data is treated as valid.
			If f.Grid.ControlPermissions.CurrentPermissionType = PermissionType.Read OrElse f.Grid.Data Is Nothing Then
				Return True
			End If

			' Any row whose stored COLUMN_ISVALID flag is False makes the grid invalid.
			If f.Grid.Data.AsEnumerable.Any(Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)) Then returnFalse = True
			Dim gridCurrentRow = f.Grid.CurrentRow(True)
			' When no stored flag fails and the grid is dirty, the answer comes from
			' Grid_RowIsValid on the current row.
			If Not returnFalse AndAlso f.Grid.IsDirty AndAlso Not gridCurrentRow Is Nothing Then
				Return Grid_RowIsValid(gridCurrentRow)
			End If

			Return Not returnFalse
		End Function

		Public Function Grid_RowIsValid(row As GridRow) As Boolean
			Dim f As Fields = _cfg.Fields

			If row Is Nothing Then
				Return False
			ElseIf CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then
				Return True
			ElseIf row.ValidationValue(Fields.Grid_Columns.CalendarYear) Is Nothing Then
				Return False
			ElseIf row.ValidationValue(Fields.Grid_Columns.ProjectTypeID) Is Nothing Then
				Return False
			ElseIf row.ValidationValue(Fields.Grid_Columns.ProjectComplexityID) Is Nothing Then
				Return False
			ElseIf row.ValidationValue(Fields.Grid_Columns.CurrencyID) Is Nothing Then
				Return False
			ElseIf row.ValidationValue(Fields.Grid_Columns.StandardPrice) Is Nothing Then
				Return False
			ElseIf row.ValidationValue(Fields.Grid_Columns.StandardPrice) < 0 Then
				Return False
			End If

			Return True
		End Function


#End Region

#Region " Data Methods "

		Public Sub RefreshState()
			Dim f As Fields = _cfg.Fields

			Try
				_currentState = GetState()

				' Reset all buttons and controls back to what the ControlGroupPermissions are set to.
				f.GridTab.ControlPermissions.ResetState()
				f.ExportReportButton.ControlPermissions.ResetState()

				' QV-3210 - turn off export report if no grid data
				If _currentState.HasNoGridData Then
					' With no grid data there is nothing to export, so the export button is made
					' read-only.
					f.ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Read
				End If

				'Apply the security permission type for all controls.
				f.ExportReportButton.ControlPermissions.ApplyPermissionType()

				f.GridTab.ControlPermissions.ApplyPermissionType()

			Catch scrDataException As ScreenDataException
				_cfg.SetAbortAndClose(sda:=scrDataException,
										errorMessage:=scrDataException.Message,
										parameterText:=scrDataException.ParameterText,
										userErrorMessage:=scrDataException.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(sda:=ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

#End Region

#Region " Save / Cancel "

		Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)
			' Both flags start True, so whenever Save is writable, Grid_Save runs and its result
			' alone picks the branch below.
			Dim newRecordsSavedSuccessfully As Boolean = True
			Dim thereAreNewRecordsToSave As Boolean = True
			Dim f As Fields = _cfg.Fields

			If f.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
				If newRecordsSavedSuccessfully Then

					If thereAreNewRecordsToSave Then
						thereAreNewRecordsToSave = _cfg.DataBinder.Grid_Save()
					End If

					If f.Grid.HasError Then
						' The message uses the grid's error count. For example, an ErrorCount of 2
						' gives "2 record(s) could not be saved...".
						f.Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", f.Grid.ErrorCount)
					Else
						f.Grid.SaveErrorMessage = Nothing
					End If
				End If

				' When Grid_Save returns True, the whole screen refreshes. When it returns False,
				' only the grid reloads and any error message is shown.
				If newRecordsSavedSuccessfully And thereAreNewRecordsToSave Then
					'All of the changes were saved successfully
					_cfg.Refresh()
				ElseIf newRecordsSavedSuccessfully Then
					' Saving was not fully successful, there were grid errors
					_cfg.DataBinder.Refresh_Grid()

					If f.Grid.HasError Then MessageBoxHelper.ShowOK(f.Grid.SaveErrorMessage)
				End If
			End If
		End Sub

		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			Dim f As Fields = _cfg.Fields
			' Cancel discards edits by refreshing the whole screen. The handler does no permission
			' check of its own; the Alt+C shortcut checks before calling it.
			_cfg.Refresh()
		End Sub

		Friend Sub Grid_Leave(sender As Object, e As EventArgs)
			Dim f As Fields = _cfg.Fields
			' Leaving the grid while it is invalid and positioned on the new-row line deletes that
			' row, so a half-filled new row is discarded.
			If Not Grid_IsValid() AndAlso Not f.Grid.CurrentRow(False) Is Nothing AndAlso f.Grid.CurrentRow(False).IsNewRow Then f.Grid.DeleteCurrentRow()
		End Sub

#End Region

	End Class
End Namespace
