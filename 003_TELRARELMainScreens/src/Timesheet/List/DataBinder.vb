' Loads timesheet rows and the lists behind the filter panel for the timesheet list screen, then
' pushes them into the controls held by the screen's Configuration. RefreshMainFilters fills each
' filter combo box from the data layer. Before the screen is initialised it also sets default or
' spawn-supplied selections. It enables a dependent combo only when its parent has a value, then
' shows or hides the filter button using Filters_IsValid. Refresh_Grid reads the current filter
' values, fetches matching rows, adds bookkeeping columns and merges any pending error rows before
' binding. Data-layer failures are raised as ScreenDataException.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace Timesheet.List
Public Class DataBinder
	''' <summary>
	''' Owning screen configuration; every method here takes from it the Fields control set, the
	''' initialisation state, the spawn parameters and the abort handling.
	''' </summary>
	Private ReadOnly _cfg As Configuration
	Public Property IsDirty As Boolean = False

	Public Sub New(configuration As Configuration)
		_cfg = configuration
	End Sub

#Region " Grid "
	''' <summary>
	''' Queries timesheets with the eleven filter values as they stand now, so call it after
	''' RefreshMainFilters whenever the filters change. Every exception is passed to
	''' SetAbortAndClose. The Finally block escalates to MainForm.ScreenCriticalError whenever that
	''' call left the configuration flagged for abort.
	''' </summary>
	Public Sub Refresh_Grid()
		Dim f As Fields = _cfg.Fields
		Try
			Grid_DATA.CacheItem = RENNONOR.DataLayer.Timesheet_List.Get(f.LocationIDFilterComboBox.SelectedValue, f.TeamMemberUIDFilterComboBox.SelectedValue, f.CostCentreIDFilterComboBox.SelectedValue, f.ProjectIDFilterComboBox.SelectedValue, f.TimesheetTypeIDFilterComboBox.SelectedValue, f.TimesheetYearFilterComboBox.SelectedValue, f.DateFromFilterDatePicker.Value, f.DateToFilterDatePicker.Value, f.OfficeIDFilterComboBox.SelectedValue, f.ClientID, f.TimesheetSubTypeIDFilterComboBox.SelectedValue)
			' An unsuccessful fetch is turned into a ScreenDataException so the first Catch can
			' pass its parameter and user text to SetAbortAndClose.
			If Not Grid_DATA.CacheItem.Success Then
				Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)
			End If

			' Runtime permission is set before binding, and ApplyPermissionType at the end of the
			' Try puts it into effect.
			f.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Modify
			Dim dt As DataTable = Grid_DATA.CacheItem.Data
			' Bookkeeping columns appended to the fetched table. Their defaults mark each fetched
			' row as valid, not deleted, unchanged and without errors. Error rows copied in below
			' overwrite these values through ItemArray, which assigns by position, so their column
			' layout must line up with this table.
			dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
			dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

			' When ErrorData is set, its rows carry error text. Each row is matched by TimesheetID
			' to the freshly fetched data so the errors stay visible after the reload.
			If f.Grid.ErrorData IsNot Nothing Then
				Dim missingrows As New List(Of String)
				For Each errrow As DataRow In f.Grid.ErrorData.Rows
					Dim id As Integer? = errrow.Field(Of Integer?)(Fields.Grid_Columns.TimesheetID.ColumnName)
					' A row with an ID replaces the fetched row that has the same TimesheetID. If
					' no such row came back, the ID and the error text from its first '*' onward
					' are collected for the message below.
					If id IsNot Nothing Then
						Dim rows = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.TimesheetID.ColumnName) = id Select row
						If Not rows.Any Then
							Dim errortext$ = errrow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
							missingrows.Add($"{Fields.Grid_Columns.TimesheetID.ColumnName}: {id}{vbCrLf}{errortext.Substring(errortext.IndexOf("*"c)) & vbCrLf & ""}")
						Else
							Dim row As DataRow = rows(0)
							' Overwrites the fetched row's values in place. The row keeps its
							' position in dt but takes the error row's contents, including its
							' error flag and text.
							dt.Rows(dt.Rows.IndexOf(row)).ItemArray = errrow.ItemArray
						End If
					Else
						' A row with no TimesheetID has no fetched counterpart, so it is inserted
						' as a new row at the top of the table.
						Dim row As DataRow = dt.NewRow()
						row.ItemArray = errrow.ItemArray
						dt.Rows.InsertAt(row, 0)
					End If
				Next
				If missingrows.Count > 0 Then
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, missingrows.ToArray)}", False)
				End If
				' The error button column is shown only when at least one error row made it onto
				' the grid. Example: 3 error rows with 3 missing gives 3 > 3, which is false, so
				' the column is hidden; 3 error rows with 1 missing shows it.
				If f.Grid.ErrorData.Rows.Count > missingrows.Count Then
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
				End If
				' Merged error rows leave the grid marked dirty, while a load without errors marks
				' it clean.
				f.Grid.IsDirty = True
			Else
				Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
				f.Grid.IsDirty = False
			End If
			' ErrorData is cleared once it has been handled, so a later refresh does not merge the
			' same rows again.
			f.Grid.ErrorData = Nothing

			f.Grid.RefreshGrid(dt, Nothing)
			f.Grid.ControlPermissions.ApplyPermissionType()
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub
#End Region

#Region " Filter Panel "
	''' <summary>
	''' Events are suppressed while the combos are repopulated and reselected, and the Finally block
	''' restores them even when a fetch throws. Exceptions are not caught here and reach the caller.
	''' Selections are seeded only while the configuration is not yet initialised, so later calls
	''' keep the user's choices and only reload the lists and dependent combos.
	''' </summary>
	Public Sub RefreshMainFilters()
		Dim f As Fields = _cfg.Fields

		WFSV.IsSuppressEvents = True
		Try

		' On the first pass every filter is cleared, so the defaults below start from an empty
		' panel.
		If Not _cfg.IsInitialised Then
			f.TimesheetYearFilterComboBox.SelectedValue = Nothing
			f.TeamMemberUIDFilterComboBox.SelectedValue = Nothing
			f.TimesheetTypeIDFilterComboBox.SelectedValue = Nothing
			f.ClientID = Nothing
			f.ProjectIDFilterComboBox.SelectedValue = Nothing
			f.TimesheetSubTypeIDFilterComboBox.SelectedValue = Nothing
			f.CostCentreIDFilterComboBox.SelectedValue = Nothing
			f.LocationIDFilterComboBox.SelectedValue = Nothing
			f.OfficeIDFilterComboBox.SelectedValue = Nothing
			f.DateFromFilterDatePicker.Value = Nothing
			f.DateToFilterDatePicker.Value = Nothing
		End If

		FILTER_PANEL_DATA.TimesheetYear_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(False, False, True, False, False, True, False, Nothing, False, False, Nothing)
		If Not FILTER_PANEL_DATA.TimesheetYear_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.TimesheetYear_CACHEITEM, False, False)
		f.TimesheetYearFilterComboBox.Initialize(FILTER_PANEL_DATA.TimesheetYear_CACHEITEM.Data, Common.DAL.Silos.CalendarYear.Fields.CALENDARYEAR, Common.DAL.Silos.CalendarYear.Fields.CALENDARYEAR)
		' Without spawn values the year defaults to the year of SysDate; with them, the spawn
		' caller's year is used. If SysDate is Nothing, the null-conditional yields Nothing and no
		' year is selected.
		If Not _cfg.IsInitialised Then
			If Not _cfg.SpawnParameters.HasSpawnCallValue Then
				f.TimesheetYearFilterComboBox.SelectedValue = RENNONOR.SysDate?.Year
			End If
			If _cfg.SpawnParameters.HasSpawnCallValue Then
				f.TimesheetYearFilterComboBox.SelectedValue = _cfg.SpawnParameters.TimesheetYear
			End If
		End If

		FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, False)
		If Not FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM, False, False)
		f.TeamMemberUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Data, Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
		' By default the current user is selected as team member, unless the spawn call supplies
		' one.
		If Not _cfg.IsInitialised Then
			If Not _cfg.SpawnParameters.HasSpawnCallValue Then
				f.TeamMemberUIDFilterComboBox.SelectedValue = WFSV.CurrentUser.UserID
			End If
			If _cfg.SpawnParameters.HasSpawnCallValue Then
				f.TeamMemberUIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.TeamMemberUID
			End If
		End If

		FILTER_PANEL_DATA.TimesheetTypeID_CACHEITEM = RENNONOR.DataLayer.TimesheetType.Get(Nothing, False)
		If Not FILTER_PANEL_DATA.TimesheetTypeID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.TimesheetTypeID_CACHEITEM, False, False)
		f.TimesheetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TimesheetTypeID_CACHEITEM.Data, Common.DAL.Silos.TimesheetType.Fields.TIMESHEETTYPEID, Common.DAL.Silos.TimesheetType.Fields.TIMESHEETTYPENAME)

		FILTER_PANEL_DATA.CostCentreID_CACHEITEM = RENNONOR.DataLayer.CostCentre.Get(False)
		If Not FILTER_PANEL_DATA.CostCentreID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.CostCentreID_CACHEITEM, False, False)
		f.CostCentreIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CostCentreID_CACHEITEM.Data, Common.DAL.Silos.CostCentre.Fields.COSTCENTREID, Common.DAL.Silos.CostCentre.Fields.COSTCENTRENAME)

		FILTER_PANEL_DATA.LocationID_CACHEITEM = RENNONOR.DataLayer.Location.Get(False, Nothing)
		If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
		f.LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Common.DAL.Silos.Location.Fields.LOCATIONID, Common.DAL.Silos.Location.Fields.LOCATIONNAME)

		FILTER_PANEL_DATA.OfficeID_CACHEITEM = RENNONOR.DataLayer.Office_SimpleList.Get(Nothing)
		If Not FILTER_PANEL_DATA.OfficeID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.OfficeID_CACHEITEM, False, False)
		f.OfficeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OfficeID_CACHEITEM.Data, Common.DAL.Silos.Office_SimpleList.Fields.OFFICEID, Common.DAL.Silos.Office_SimpleList.Fields.OFFICENAME)

		' Without spawn values both dates default to the day before SysDate, which gives a
		' single-day range. With spawn values, the range passed by the caller is used instead.
		If Not _cfg.IsInitialised Then
			If Not _cfg.SpawnParameters.HasSpawnCallValue Then
				f.DateFromFilterDatePicker.Value = RENNONOR.SysDate?.AddDays(-1)
			End If
			If _cfg.SpawnParameters.HasSpawnCallValue Then
				f.DateFromFilterDatePicker.Value = _cfg.SpawnParameters.DateFrom
			End If
		End If

		If Not _cfg.IsInitialised Then
			If Not _cfg.SpawnParameters.HasSpawnCallValue Then
				f.DateToFilterDatePicker.Value = RENNONOR.SysDate?.AddDays(-1)
			End If
			If _cfg.SpawnParameters.HasSpawnCallValue Then
				f.DateToFilterDatePicker.Value = _cfg.SpawnParameters.DateTo
			End If
		End If

		' The project list depends on the chosen client. With a ClientID it is loaded for that
		' client and made editable; otherwise its selection is cleared and it is left visible
		' only.
		If f.ClientID IsNot Nothing Then
			FILTER_PANEL_DATA.ProjectID_CACHEITEM = RENNONOR.DataLayer.Project_SimpleList.Get(Nothing, f.ClientID, False, False)
			If Not FILTER_PANEL_DATA.ProjectID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ProjectID_CACHEITEM, False, False)
			f.ProjectIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProjectID_CACHEITEM.Data, Common.DAL.Silos.Project_SimpleList.Fields.PROJECTID, Common.DAL.Silos.Project_SimpleList.Fields.PROJECTFULLNAME)
			f.ProjectIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Modify
		Else
			f.ProjectIDFilterComboBox.SelectedValue = Nothing
			f.ProjectIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
		End If

		' The subtype list depends on the selected timesheet type in the same way as the project
		' list depends on the client.
		If f.TimesheetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
			FILTER_PANEL_DATA.TimesheetSubTypeID_CACHEITEM = RENNONOR.DataLayer.TimesheetSubType.Get(f.TimesheetTypeIDFilterComboBox.SelectedValue)
			If Not FILTER_PANEL_DATA.TimesheetSubTypeID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.TimesheetSubTypeID_CACHEITEM, False, False)
			f.TimesheetSubTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TimesheetSubTypeID_CACHEITEM.Data, Common.DAL.Silos.TimesheetSubType.Fields.TIMESHEETSUBTYPEID, Common.DAL.Silos.TimesheetSubType.Fields.TIMESHEETSUBTYPENAME)
			f.TimesheetSubTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Modify
		Else
			f.TimesheetSubTypeIDFilterComboBox.SelectedValue = Nothing
			f.TimesheetSubTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
		End If

		' Refreshes the client selector's text to match ClientID. It runs inside the Try, so
		' events stay suppressed while the value is set.
		ClientIDFilterSelector_SetDisplayValue()

		Finally
			WFSV.IsSuppressEvents = False
		End Try

		' Evaluated after events are re-enabled. The filter button is given Modify only when
		' Filters_IsValid passes, otherwise it is hidden.
		f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = If(_cfg.DataBinder.Filters_IsValid(), RalnoRo.WinForms.Security.PermissionType.Modify, RalnoRo.WinForms.Security.PermissionType.Invisible)
	End Sub

	''' <summary>
	''' Requires a year, and requires each non-empty date to lie within its own picker's MinValue to
	''' MaxValue range. It then defers to Filters_IsSelected.
	''' </summary>
	Public Function Filters_IsValid() As Boolean
		Dim f As Fields = _cfg.Fields

		If f.TimesheetYearFilterComboBox.SelectedValue Is Nothing Then Return False
		If f.DateFromFilterDatePicker.Value IsNot Nothing AndAlso f.DateFromFilterDatePicker.Value < f.DateFromFilterDatePicker.MinValue Then Return False
		If f.DateFromFilterDatePicker.Value IsNot Nothing AndAlso f.DateFromFilterDatePicker.Value > f.DateFromFilterDatePicker.MaxValue Then Return False
		If f.DateToFilterDatePicker.Value IsNot Nothing AndAlso f.DateToFilterDatePicker.Value < f.DateToFilterDatePicker.MinValue Then Return False
		If f.DateToFilterDatePicker.Value IsNot Nothing AndAlso f.DateToFilterDatePicker.Value > f.DateToFilterDatePicker.MaxValue Then Return False

		If Not Filters_IsSelected() Then Return False

		Return True
	End Function

	''' <summary>
	''' Returns True as soon as any one filter holds a value. It returns False only when all eleven
	''' filters, including ClientID and both dates, are empty.
	''' </summary>
	Public Function Filters_IsSelected() As Boolean
		Dim f As Fields = _cfg.Fields

		If f.TimesheetYearFilterComboBox.SelectedValue IsNot Nothing Then Return True
		If f.TeamMemberUIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
		If f.TimesheetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
		If f.ClientID IsNot Nothing Then Return True
		If f.ProjectIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
		If f.TimesheetSubTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
		If f.CostCentreIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
		If f.LocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
		If f.OfficeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
		If f.DateFromFilterDatePicker.Value IsNot Nothing Then Return True
		If f.DateToFilterDatePicker.Value IsNot Nothing Then Return True

		Return False
	End Function

	''' <summary>
	''' Shows the name for ClientID by looking it up through Client_Search and taking CLIENTNAME
	''' from the first row. An empty result or a missing ClientID clears the display. A failed
	''' lookup throws ScreenDataException to the caller.
	''' </summary>
	Public Sub ClientIDFilterSelector_SetDisplayValue()
		Dim f As Fields = _cfg.Fields
		If f.ClientID IsNot Nothing Then
			Dim cacheitem = RENNONOR.DataLayer.Client_Search.Get(Nothing, f.ClientID, False)
			If Not cacheitem.Success Then Throw New Common.Structures.ScreenDataException(cacheitem, False, False)
			If Not cacheitem.IsEmpty Then
				f.ClientIDFilterSelector.Value = cacheitem.Data.Rows(0).Field(Of String)(Common.DAL.Silos.Client_Search.Fields.CLIENTNAME)
			Else
				f.ClientIDFilterSelector.Value = Nothing
			End If
		Else
			f.ClientIDFilterSelector.Value = Nothing
		End If
	End Sub
#End Region

End Class
End Namespace
