' Loads the engagement letter list into the screen's grid and fills its filter panel, using
' controls and state reached through the shared configuration object. Refresh_Grid fetches rows
' for the current filter selections and adds client-side status columns. It then merges any rows
' held in the grid's error data back into the fresh table before rebinding. RefreshMainFilters
' fills each filter combo box, applies spawn or stored values only before the screen is
' initialised, then sets the client selector text and enables the filter button through
' Filters_IsValid.
Option Strict On
Option Explicit On
Option Infer On

Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace EngagementLetter.List

	Public Class DataBinder

		''' <summary>
		''' Screen configuration read by every method: controls, spawn parameters, initialisation
		''' state and abort handling.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#Region " --->  PROPERTIES "

		Public Property IsDirty As Boolean = False

#End Region

#Region " --->  CONSTRUCTOR & DISPOSABLE "

		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration
		End Sub

#End Region

#Region " --->  GRID METHODS "

		Public Sub Refresh_Grid()

			Try

				Dim CONTROLS = _cfg.Fields

				'CacheItem
				Grid_DATA.CacheItem = RENNONOR.DataLayer.EngagementLetter_List.Get(CONTROLS.AdminUIDFilterComboBox.SelectedValue,
																						CONTROLS.CalendarYearFilterComboBox.SelectedValue,
																						CONTROLS.ClientID,
																						CONTROLS.FilterEngagementLetterStatusIDFilterComboBox.SelectedValue,
																						CONTROLS.TaxContactUIDFilterComboBox.SelectedValue)

				'REPORT ANY ERROR!
				If Not Grid_DATA.CacheItem.Success Then
					' Caught below, where the exception's details go to SetAbortAndClose, so the
					' Finally block raises the critical screen error.
					Throw New ScreenDataException(Grid_DATA.CacheItem)
				End If

				'CONTROL PERMISSION (READ)
				CONTROLS.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Read

				Dim TABLE = Grid_DATA.CacheItem.Data

				' These status columns are not in the fetched data; their defaults mark each
				' fetched row as valid, not deleted, unchanged and error-free.
				TABLE.Columns _
						.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})

				TABLE.Columns _
						.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

				TABLE.Columns _
						.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

				TABLE.Columns _
						.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

				TABLE.Columns _
						.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				'DATA REFRESH - ERROR ROWS?
				If CONTROLS.Grid.ErrorData IsNot Nothing Then

					' Collects one message per error row whose record is no longer in the fresh
					' table.
					Dim ERROR_ROW_MESSAGES As New List(Of String)

					For Each _NEWROW As DataRow In CONTROLS.Grid.ErrorData.Rows

						' An error row with an ID is an existing record; one without an ID is
						' treated as a new, unsaved row and inserted below.
						Dim _UID As Integer? = _NEWROW.Field(Of Integer?)(Fields.Grid_Columns.EngagementLetterID.ColumnName)

						If _UID IsNot Nothing Then

							Dim _MATCHED_ROWS = From row As DataRow In TABLE.Rows
													Where row.Field(Of Integer?)(Fields.Grid_Columns.EngagementLetterID.ColumnName) = _UID

							If Not _MATCHED_ROWS.Any Then
								Dim _ERROR_TEXT = _NEWROW.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
								' Keeps only the error text from its first asterisk onwards.
								ERROR_ROW_MESSAGES.Add($"{Fields.Grid_Columns.EngagementLetterID.ColumnName}: {_UID}{vbCrLf}{_ERROR_TEXT.Substring(_ERROR_TEXT.IndexOf("*"c))}{vbCrLf}" & "")
								Continue For
							End If

							' Replaces every column of the fetched row with the error row's
							' values, so the user's edits and error flags survive the refresh;
							' both tables must share the same column layout.
							TABLE.Rows(TABLE.Rows.IndexOf(_MATCHED_ROWS(0))).ItemArray = _NEWROW.ItemArray
							Continue For

						End If

						Dim _NEWDATAROW As DataRow = TABLE.NewRow

						_NEWDATAROW.ItemArray = _NEWROW.ItemArray

						' Each new row goes to the top, so error rows A then B end up displayed as
						' B, A.
						TABLE.Rows.InsertAt(_NEWDATAROW, 0)

					Next

					If ERROR_ROW_MESSAGES.Count > 0 Then
						MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" &
						"Rows affected:" & vbCrLf & vbCrLf &
										String.Join(vbCrLf, ERROR_ROW_MESSAGES.ToArray) & "")
					End If

					' Unmatched rows are the only ones that add messages, so a larger row count
					' means some error rows are on the grid; e.g. 3 error rows with 1 unmatched
					' leaves 2 shown and enables the error button.
					If CONTROLS.Grid.ErrorData.Rows.Count > ERROR_ROW_MESSAGES.Count Then
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Delete
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
					End If

					' The grid now carries unsaved error rows, so it is flagged dirty.
					CONTROLS.Grid.IsDirty = True

				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
					CONTROLS.Grid.IsDirty = False
				End If

				' Cleared so the next refresh does not merge the same error rows again.
				CONTROLS.Grid.ErrorData = Nothing

				CONTROLS.Grid.RefreshGrid(TABLE, Nothing)

				CONTROLS.Grid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException

				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				' Runs on success as well, but only acts once either handler has set the abort
				' flag.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub
#End Region

#Region " --->  FILTER METHODS "

		Public Sub RefreshMainFilters()

			Dim CONTROLS = _cfg.Fields

			' Stops control event handlers from reacting while filters are cleared and combo boxes
			' repopulated; restored before the button state is set.
			WFSV.IsSuppressEvents = True

			'INITIALISED?
			If Not _cfg.IsInitialised Then

				'CLEAR FILTERS!
				CONTROLS.CalendarYearFilterComboBox.SelectedValue = Nothing
				' Before initialisation every filter starts empty, so only spawn or stored values
				' can fill them.
				CONTROLS.ClientID = Nothing
				CONTROLS.TaxContactUIDFilterComboBox.SelectedValue = Nothing
				CONTROLS.AdminUIDFilterComboBox.SelectedValue = Nothing
				CONTROLS.FilterEngagementLetterStatusIDFilterComboBox.SelectedValue = Nothing

			End If

			'CacheItem
			FILTER_PANEL_DATA.CalendarYear_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(True, False, False, False, False, False, True, Nothing, False, False, Nothing)

			'REPORT ANY ERROR!
			If Not FILTER_PANEL_DATA.CalendarYear_CACHEITEM.Success Then
				' Unlike Refresh_Grid, this method has no handler, so the exception goes to the
				' caller.
				Throw New ScreenDataException(FILTER_PANEL_DATA.CalendarYear_CACHEITEM, False, False)
			End If

			'CONTROL INITIALISE
			CONTROLS.CalendarYearFilterComboBox _
					.Initialize(FILTER_PANEL_DATA.CalendarYear_CACHEITEM.Data,
					CalendarYear.Fields.CALENDARYEAR,
					CalendarYear.Fields.CALENDARYEAR)

			'INITIALISED?
			If Not _cfg.IsInitialised Then

				'FORM OPENED FROM ANOTHER SCREEN?
				If _cfg.SpawnParameters.HasSpawnCallValue Then

					' A value passed from the opening screen takes priority over the stored
					' calendar year.
					CONTROLS.CalendarYearFilterComboBox.SelectedValue = _cfg.SpawnParameters.CalendarYear

				End If

				'STORED VALUE?
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then
					' Without spawn values, the calendar year stored by the filter helper is
					' reused.
					CONTROLS.CalendarYearFilterComboBox.SelectedValue = FilterAutoPopulateHelper.CalendarYear
				End If

				'SET STORED VALUE
				FilterAutoPopulateHelper.CalendarYear = CONTROLS.CalendarYearFilterComboBox.SelectedValue

			End If

			'FORM OPENED FROM ANOTHER SCREEN?
			If Not _cfg.IsInitialised _
			AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
				' Set before ClientIDFilterSelector_SetDisplayValue runs, which reads ClientID to
				' show the client name.
				CONTROLS.ClientID = _cfg.SpawnParameters.ClientID
			End If

			'CacheItem
			FILTER_PANEL_DATA.TaxContactUID_CACHEITEM = RENNONOR.DataLayer.DBUser_TeamRole.Get(False, False, True)
			'REPORT ANY ERROR!
			If Not FILTER_PANEL_DATA.TaxContactUID_CACHEITEM.Success Then
				' Same data-layer call as for the admin filter, but with different flags.
				Throw New ScreenDataException(FILTER_PANEL_DATA.TaxContactUID_CACHEITEM, False, False)
			End If
			'CONTROL INITIALISE
			CONTROLS.TaxContactUIDFilterComboBox _
					.Initialize(FILTER_PANEL_DATA.TaxContactUID_CACHEITEM.Data,
					DBUser_TeamRole.Fields.DBUSERID,
					DBUser_TeamRole.Fields.DISPLAYNAME)

			'CacheItem
			FILTER_PANEL_DATA.AdminUID_CACHEITEM = RENNONOR.DataLayer.DBUser_TeamRole.Get(True, False, False)
			'REPORT ANY ERROR!
			If Not FILTER_PANEL_DATA.AdminUID_CACHEITEM.Success Then
				' Failures of each lookup abort the remaining filter set-up.
				Throw New ScreenDataException(FILTER_PANEL_DATA.AdminUID_CACHEITEM, False, False)
			End If
			'CONTROL INITIALISE
			CONTROLS.AdminUIDFilterComboBox _
					.Initialize(FILTER_PANEL_DATA.AdminUID_CACHEITEM.Data,
					DBUser_TeamRole.Fields.DBUSERID,
					DBUser_TeamRole.Fields.DISPLAYNAME)

			'CacheItem
			FILTER_PANEL_DATA.FilterEngagementLetterStatusID_CACHEITEM = RENNONOR.DataLayer.EngagementLetterStatus.Get
			'REPORT ANY ERROR!
			If Not FILTER_PANEL_DATA.FilterEngagementLetterStatusID_CACHEITEM.Success Then
				' Status lookup failures also stop the method before events are re-enabled.
				Throw New ScreenDataException(FILTER_PANEL_DATA.FilterEngagementLetterStatusID_CACHEITEM, False, False)
			End If
			'CONTROL INITIALISE
			CONTROLS.FilterEngagementLetterStatusIDFilterComboBox _
					.Initialize(FILTER_PANEL_DATA.FilterEngagementLetterStatusID_CACHEITEM.Data,
					EngagementLetterStatus.Fields.ENGAGEMENTLETTERSTATUSID,
					EngagementLetterStatus.Fields.ENGAGEMENTLETTERSTATUSNAME)

			'SET PSEUDO-FILTER CONTROL (LOOKUP-BUTTON WITH SEARCH SCREEN) DISPLAY VALUE!
			ClientIDFilterSelector_SetDisplayValue()

			' Events resume only after every combo box and the client display value are set.
			WFSV.IsSuppressEvents = False

			'FILTER APPLY BUTTON ENABLED?
			If _cfg.DataBinder.Filters_IsValid Then
				'ENABLE BUTTON
				CONTROLS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Read
			Else
				'DISABLE BUTTON
				CONTROLS.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
			End If

		End Sub

		''' <summary>
		''' Only the calendar year is required; the other filters may stay empty.
		''' </summary>
		Public Function Filters_IsValid() As Boolean
			Dim CONTROLS = _cfg.Fields
			Return CONTROLS.CalendarYearFilterComboBox.SelectedValue.HasValue
		End Function

		''' <summary>
		''' Looks up the selected client by ID and shows its name; no ID or no matching row clears
		''' the selector.
		''' </summary>
		Public Sub ClientIDFilterSelector_SetDisplayValue()

			Dim CONTROLS = _cfg.Fields

			If CONTROLS.ClientID.HasValue Then

				'CacheItem
				Dim CLIENT_CACHEITEM = RENNONOR.DataLayer.Client_Search.Get(Nothing, CONTROLS.ClientID, False)
				'REPORT ANY ERROR!
				If Not CLIENT_CACHEITEM.Success Then
					' Thrown to the caller, as in RefreshMainFilters.
					Throw New ScreenDataException(CLIENT_CACHEITEM, False, False)
				End If

				If Not CLIENT_CACHEITEM.IsEmpty Then
					'CONTROL DATASOURCE
					CONTROLS.ClientIDFilterSelector.Value = CLIENT_CACHEITEM.Data.Rows(0).Field(Of String)(Client_Search.Fields.CLIENTNAME)
				Else
					'CONTROL DATASOURCE
					CONTROLS.ClientIDFilterSelector.Value = Nothing
				End If

			Else
				'CONTROL DATASOURCE
				CONTROLS.ClientIDFilterSelector.Value = Nothing
			End If

		End Sub

#End Region

	End Class

End Namespace
