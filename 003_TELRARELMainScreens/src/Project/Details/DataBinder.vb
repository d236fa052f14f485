' Loads one project record and several related lists into a details screen whose values and
' controls live in the shared configuration's Fields. RefreshControls clears the fields on the
' first pass, then LoadScreenData fetches the project row into SCREENDATA.CacheItem, and its
' columns are copied into the fields and text boxes. Each Refresh_*Grid method fetches its list,
' adds five internal columns, merges back rows kept in the grid's ErrorData, and passes the table
' to the grid. Any failure sets abort-and-close on the configuration and raises
' MainForm.ScreenCriticalError. Main_Save writes the assigned user, and ProjectActionGrid_Save
' records rows that fail to delete in ErrorData for the next refresh.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Project.Details
''' <summary>
''' Holds no screen state of its own beyond IsDirty; every method reads and writes through
''' _cfg.Fields, so all instances built on the same Configuration share the same values. The grid
''' refresh methods read ProjectID and ClientID, which RefreshControls fills from the loaded
''' project.
''' </summary>
Public Class DataBinder


#Region "Props & Cons"

	''' <summary>
	''' Shared screen configuration: Fields carries the bound values and controls, and
	''' IsInitialised, SpawnParameters and the abort-and-close state steer how refresh and error
	''' handling behave.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	''' <summary>
	''' Within this class it is only ever set to False: after a full RefreshControls and after a
	''' successful Main_Save.
	''' </summary>
	Public Property IsDirty As Boolean = False

	Public Sub New(configuration As Configuration)
		_cfg = configuration
		IsDirty = False
	End Sub

#End Region


#Region "Screen Data"

	''' <summary>
	''' Precondition: _cfg.Fields.ProjectID decides whether a record is fetched. Errors are thrown
	''' rather than caught here, so they surface in RefreshControls' caller.
	''' </summary>
	Private Sub LoadScreenData()
		With _cfg.Fields

			If .ProjectID.HasValue Then
				Dim itm = RENNONOR.DataLayer.Project.Get(.ProjectID)
				If Not itm.Success Then Throw New ScreenDataException(itm)
				' A successful call that does not return exactly one row is treated as an error
				' too, using the two-argument constructor, so the field copying in RefreshControls
				' never reads from a zero-row or multi-row result.
				If Not itm.IsSingleRow Then Throw New ScreenDataException(itm, True)
				SCREENDATA.CacheItem = itm
			Else
				' Clearing the cache when there is no project stops a record loaded earlier from
				' being read on this refresh.
				SCREENDATA.CacheItem = Nothing
			End If
		End With
	End Sub

#End Region

#Region "Data Refresh on Control"

	Public Sub RefreshControls()
		With _cfg.Fields
			' Set before any field or control is written and reset to False on both the
			' early-abort exit and the normal end.
			WFSV.IsSuppressEvents = True
			'
			'Effectively initialises some key constants for case when the control has to be refreshed
			'
			If Not _cfg.IsInitialised Then
				.AssignedToTeamRoleID = Nothing
				.ClientID = Nothing

				.CompositeTaxYearTo = Nothing

				.HasChildProject = False
				.HasLegacyProject = False
				.HasParentProject = False
				.HasRelatedLegacyProject = False
				.HasRelatedProject = False
				.HasTaxReturn = False

				.InHouseKPITrafficLightID = Nothing

				.IsComplete = False
				.IsNotComplete = False

				.LegacyProjectID = Nothing
				.ParentProjectID = Nothing

				.ProjectAndAffliationFullName = Nothing
				.ProjectID = Nothing
				.ProjectTypeID = Nothing

				.RoleKPITrafficLightID = Nothing

				.TrafficLightID = Nothing

				.AssignedToTeamRoleNameTextBox.Value = Nothing
				.AssignedToWorkflowStatusNameTextBox.Value = Nothing

				.CCHFormIDTextBox.Value = Nothing
				.ClientNameTextBox.Value = Nothing
				.ClientRefTextBox.Value = Nothing

				.CompositeDueDateTextBox.Value = Nothing
				.CurrentCountryNameTextBox.Value = Nothing

				.FilingMethodNameTextBox.Value = Nothing
				.FormQtyTextBox.Value = Nothing

				.InHouseDaysTextBox.Value = Nothing
				.InHouseKPIDaysTextBox.Value = Nothing
				.InHouseKPIStatusNameTextBox.Value = Nothing

				.IsUrgentCheckBox.IsChecked = False

				.KPIDeliveryDateTextBox.Value = Nothing

				.NotesTextBox.Value = Nothing

				.OfficeNameTextBox.Value = Nothing
				.OriginalDueDateTextBox.Value = Nothing

				.ParentProjectShortNameTextBox.Value = Nothing
				.ProjectComplexityNameTextBox.Value = Nothing
				.ProjectComplexityNotesTextBox.Value = Nothing
				.ProjectNameTextBox.Value = Nothing
				.ProjectStatusNameTextBox.Value = Nothing

				.ProjectTypeFullNameTextBox.Value = Nothing

				.RoleKPIDaysTextBox.Value = Nothing
				.RoleKPIStatusNameTextBox.Value = Nothing

				.TaxAuthorityNameTextBox.Value = Nothing
				.TaxYearTextTextBox.Value = Nothing

				.TeamRoleDaysTextBox.Value = Nothing

				.WorkflowTypeNameTextBox.Value = Nothing

				.AssignedToUID = Nothing

				' ProjectID is restored from SpawnParameters only on this uninitialised pass. On
				' later refreshes the reset is skipped, so the current ProjectID, including one
				' assigned by Main_Save, is the one that gets reloaded.
				.ProjectID = _cfg.SpawnParameters.ProjectID
			End If

			' Must come before the copying below, which reads every value from
			' SCREENDATA.CacheItem.
			LoadScreenData()
			' Checks the configuration's abort flag before any value is read from the cache; it
			' returns with events re-enabled and IsDirty left unchanged.
			If _cfg.IsAbortAndClose Then
				WFSV.IsSuppressEvents = False
				Exit Sub
			End If

			' Every copy below is guarded by ProjectID, so with no project the fields keep
			' whatever they already hold: the cleared values on the first pass, or earlier values
			' on a later refresh.
			If .ProjectID.HasValue Then .AssignedToTeamRoleID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.ASSIGNEDTOTEAMROLEID)
			If .ProjectID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.CLIENTID)

			If .ProjectID.HasValue Then .CompositeTaxYearTo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.COMPOSITETAXYEARTO)

			If .ProjectID.HasValue Then .HasChildProject = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.Project.Fields.HASCHILDPROJECT)
			If .ProjectID.HasValue Then .HasLegacyProject = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.Project.Fields.HASLEGACYPROJECT)
			If .ProjectID.HasValue Then .HasParentProject = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.Project.Fields.HASPARENTPROJECT)
			If .ProjectID.HasValue Then .HasRelatedLegacyProject = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.Project.Fields.HASRELATEDLEGACYPROJECT)
			If .ProjectID.HasValue Then .HasRelatedProject = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.Project.Fields.HASRELATEDPROJECT)
			If .ProjectID.HasValue Then .HasTaxReturn = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.Project.Fields.HASTAXRETURN)

			If .ProjectID.HasValue Then .InHouseKPITrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.INHOUSEKPITRAFFICLIGHTID)

			If .ProjectID.HasValue Then .IsComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.Project.Fields.ISCOMPLETE)
			If .ProjectID.HasValue Then .IsNotComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.Project.Fields.ISNOTCOMPLETE)
			' The caption gets a trailing asterisk only when IsNotComplete is True. With no
			' project, IsNotComplete keeps its earlier value, which is False after the first-pass
			' reset.
			If .IsNotComplete Then
				.AssignedToUIDSelector_Label.Caption = "File Holder: *"
			Else
				.AssignedToUIDSelector_Label.Caption = "File Holder: "
			End If

			If .ProjectID.HasValue Then .LegacyProjectID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.LEGACYPROJECTID)
			If .ProjectID.HasValue Then .ParentProjectID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.PARENTPROJECTID)

			If .ProjectID.HasValue Then .ProjectAndAffliationFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.PROJECTANDAFFLIATIONFULLNAME)
			If .ProjectID.HasValue Then .ProjectTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.PROJECTTYPEID)

			If .ProjectID.HasValue Then .RoleKPITrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.ROLEKPITRAFFICLIGHTID)

			If .ProjectID.HasValue Then .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.TRAFFICLIGHTID)

			If .ProjectID.HasValue Then .AssignedToTeamRoleNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.ASSIGNEDTOTEAMROLENAME)
			If .ProjectID.HasValue Then .AssignedToWorkflowStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.ASSIGNEDTOWORKFLOWSTATUSNAME)

			' Numeric and date values are assigned to the text boxes' Value as nullable types, so
			' a database null becomes Nothing rather than a zero or a default date.
			If .ProjectID.HasValue Then .CCHFormIDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.CCHFORMID)
			If .ProjectID.HasValue Then .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.CLIENTNAME)
			If .ProjectID.HasValue Then .ClientRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.CLIENTREF)

			If .ProjectID.HasValue Then .CompositeDueDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(TELRAREL.Common.DAL.Silos.Project.Fields.COMPOSITEDUEDATE)
			If .ProjectID.HasValue Then .CurrentCountryNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.CURRENTCOUNTRYNAME)

			If .ProjectID.HasValue Then .FilingMethodNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.FILINGMETHODNAME)
			If .ProjectID.HasValue Then .FormQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.FORMQTY)

			If .ProjectID.HasValue Then .InHouseDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TELRAREL.Common.DAL.Silos.Project.Fields.INHOUSEDAYS)
			If .ProjectID.HasValue Then .InHouseKPIDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.INHOUSEKPIDAYS)
			If .ProjectID.HasValue Then .InHouseKPIStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.INHOUSEKPISTATUSNAME)

			If .ProjectID.HasValue Then .IsUrgentCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.Project.Fields.ISURGENT)

			If .ProjectID.HasValue Then .KPIDeliveryDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(TELRAREL.Common.DAL.Silos.Project.Fields.KPIDELIVERYDATE)

			If .ProjectID.HasValue Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.NOTES)

			If .ProjectID.HasValue Then .OfficeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.OFFICENAME)

			If .ProjectID.HasValue Then .OriginalDueDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(TELRAREL.Common.DAL.Silos.Project.Fields.ORIGINALDUEDATE)

			If .ProjectID.HasValue Then .ParentProjectShortNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.PARENTPROJECTSHORTNAME)
			If .ProjectID.HasValue Then .ProjectComplexityNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.PROJECTCOMPLEXITYNAME)
			If .ProjectID.HasValue Then .ProjectComplexityNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.PROJECTCOMPLEXITYNOTES)
			If .ProjectID.HasValue Then .ProjectNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.PROJECTNAME)
			If .ProjectID.HasValue Then .ProjectStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.PROJECTSTATUSNAME)

			If .ProjectID.HasValue Then .ProjectTypeFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.PROJECTTYPEFULLNAME)

			If .ProjectID.HasValue Then .RoleKPIDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.ROLEKPIDAYS)
			If .ProjectID.HasValue Then .RoleKPIStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.ROLEKPISTATUSNAME)

			If .ProjectID.HasValue Then .TaxAuthorityNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.TAXAUTHORITYNAME)
			If .ProjectID.HasValue Then .TaxYearTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.TAXYEARTEXT)

			If .ProjectID.HasValue Then .TeamRoleDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TELRAREL.Common.DAL.Silos.Project.Fields.TEAMROLEDAYS)

			If .ProjectID.HasValue Then .WorkflowTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Project.Fields.WORKFLOWTYPENAME)

			' Both conditions are needed: the selector button gets OK only when the project has an
			' assigned team role; otherwise it gets D. With no project, AssignedToTeamRoleID may
			' still hold a value from an earlier pass, which is why ProjectID is tested as well.
			If .AssignedToTeamRoleID.HasValue And .ProjectID.HasValue Then
				.AssignedToUIDSelector_Button.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.OK
			Else
				.AssignedToUIDSelector_Button.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.D
			End If
			' AssignedToUID is loaded last because the display-name lookup on the next line reads
			' it.
			If .ProjectID.HasValue Then .AssignedToUID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.Project.Fields.ASSIGNEDTOUID)

			AssignedToUIDSelector_SetDisplayValue()
			WFSV.IsSuppressEvents = False
			' Cleared last, so writes made during the refresh do not leave the screen marked as
			' changed.
			IsDirty = False
		End With
	End Sub

#End Region

	Public Sub SetControlInitialValues()
	End Sub

#Region "Selector Display Values"

	''' <summary>
	''' Resolves AssignedToUID to a display name through DBUser_Search, passing Nothing and False
	''' for the other filters. It takes DISPLAYNAME from the first returned row. When there is no ID
	''' or the search returns no rows, the selector is cleared; when the search fails, it throws,
	''' and the exception is not caught here.
	''' </summary>
	Public Sub AssignedToUIDSelector_SetDisplayValue()
		With _cfg.Fields
			If .AssignedToUID.HasValue Then
				Dim cacheItem = RENNONOR.DataLayer.DBUser_Search.Get(.AssignedToUID, Nothing, Nothing, Nothing, False)
				If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
				If Not cacheItem.IsEmpty Then
					.AssignedToUIDSelector.Value = cacheItem.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_Search.Fields.DISPLAYNAME)
				Else
					.AssignedToUIDSelector.Value = Nothing
				End If
			Else
				.AssignedToUIDSelector.Value = Nothing
			End If
		End With
	End Sub

#End Region

#Region "Project Action Grid"

	''' <summary>
	''' Reloads the project-action list. With no project, the grid is given the H design permission
	''' and no data is fetched. ErrorData holds rows that failed in ProjectActionGrid_Save; they are
	''' merged so the user sees their error text against the current database rows. The other
	''' Refresh_*Grid methods follow the same steps with a different source and key column.
	''' </summary>
	Public Sub Refresh_ProjectActionGrid()
		With _cfg.Fields
			Try
				If .ProjectID.HasValue Then

					' The result is kept in ProjectActionGrid_DATA.CacheItem, and its Data table
					' is the one modified and shown below.
					ProjectActionGrid_DATA.CacheItem = RENNONOR.DataLayer.ProjectAction_List.Get(
						projectID:=.ProjectID
					)
					If Not ProjectActionGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ProjectActionGrid_DATA.CacheItem)

					.ProjectActionGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.OK

					' _lst refers to CacheItem.Data, so the columns and merged rows added below
					' change the table held in ProjectActionGrid_DATA.
					Dim _lst = ProjectActionGrid_DATA.CacheItem.Data

					'-- add additional columns to support internal functionality
					'--
					_lst.Columns.Add(
						New DataColumn(Fields.ProjectActionGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}
					)
					' Because of the defaults, every fetched row starts valid, not deleted,
					' unchanged, unflagged and with empty error text. The save and error logic
					' relies on these columns existing by name.
					_lst.Columns.Add(
						New DataColumn(Fields.ProjectActionGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
					)
					_lst.Columns.Add(
						New DataColumn(Fields.ProjectActionGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
					)
					_lst.Columns.Add(
						New DataColumn(Fields.ProjectActionGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
					)
					_lst.Columns.Add(
						New DataColumn(Fields.ProjectActionGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""}
					)

					'--
					'-- populate with data
					'--
					If .ProjectActionGrid.ErrorData IsNot Nothing Then
						' Gets one entry per error row whose key is no longer present in the fresh
						' list.
						Dim failedToLoadDetail As New List(Of String)
						' ErrorData rows come from a clone of the grid's Data (see
						' ProjectActionGrid_Save), so they have the same columns as _lst, internal
						' columns included; that is what lets whole ItemArrays be copied across.
						For Each row As DataRow In .ProjectActionGrid.ErrorData.Rows
							' ProjectActionID is the key used to match error rows to fresh rows; a
							' row without one is handled by the Else branch below.
							Dim PrimaryKey = row.Field(Of Integer?)(Fields.ProjectActionGrid_Columns.ProjectActionID.ColumnName)
							If PrimaryKey.HasValue Then

								'-- check whether the row still exists
								'--
								Dim matchedrows = From r As DataRow In _lst.Rows
									Where r.Field(Of Integer?)(Fields.ProjectActionGrid_Columns.ProjectActionID.ColumnName) = PrimaryKey
									Select r

								' With no match, the message holds the key column's name, a colon
								' and the key, for example 42, then a line break and the error
								' text from its first asterisk onward.
								If Not matchedrows.Any Then
									Dim errorText = row.Field(Of String)(Fields.ProjectActionGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									failedToLoadDetail.Add($"{Fields.ProjectActionGrid_Columns.ProjectActionID.ColumnName}: {PrimaryKey}{vbCrLf}{If(errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf, "")}")
								Else
									' Only the first matching row is overwritten, with all of the
									' error row's values. This puts the user's values, ErrorFlag
									' and ErrorText over the freshly loaded copy.
									_lst.Rows(_lst.Rows.IndexOf(matchedrows(0))).ItemArray = row.ItemArray
								End If

							Else
								'-- add deleted record on to the grid
								'--
								Dim _r = _lst.NewRow
								_r.ItemArray = row.ItemArray
								' Rows without a key are inserted at position 0, so they appear
								' above the fetched rows.
								_lst.Rows.InsertAt(_r, 0)

							End If
						Next
						' One message lists every unmatched row, each entry separated by a line
						' break.
						If failedToLoadDetail.Count > 0 Then
							Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, failedToLoadDetail.ToArray)}")
						End If
						' The error-button column gets D when at least one error row reached the
						' grid, and H when none did. For example, 3 error rows with 1 unmatched
						' gives D; 3 rows with 3 unmatched gives H. Keyless rows always count as
						' shown.
						If .ProjectActionGrid.ErrorData.Rows.Count > failedToLoadDetail.Count Then
							Fields.ProjectActionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.D
						Else
							Fields.ProjectActionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.H
						End If
						' Marking the grid dirty means ProjectActionGrid_Save, which does nothing
						' unless IsDirty is set, processes the merged rows again.
						.ProjectActionGrid.IsDirty = True
					Else
						Fields.ProjectActionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.H
						.ProjectActionGrid.IsDirty = False
					End If
					' Cleared before RefreshGrid so the same errors are merged only once.
					' ProjectActionGrid_Save creates a new ErrorData when it finds Nothing.
					.ProjectActionGrid.ErrorData = Nothing
					.ProjectActionGrid.RefreshGrid(_lst)

					' Design permission is OK only when a project exists and its list loaded;
					' otherwise it is H (see the Else branch).
					.ProjectActionGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.OK
				Else
					.ProjectActionGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.H
				End If

				' Runs on both branches, so the permission types set above take effect whether or
				' not there is a project.
				.ProjectActionGrid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				' Both catch blocks do the same thing: a data-layer failure and any other
				' exception, such as from the column adds or the merge, both mark the screen to
				' abort and close.
				_cfg.SetAbortAndClose(ex)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				' Tests the flag itself rather than whether an exception was caught here, so a
				' flag already set before this call also triggers the critical-error handling.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End With

	End Sub

#End Region

#Region "Client Extension Type Grid"

	''' <summary>
	''' Same steps as Refresh_ProjectActionGrid, for the client extension types linked to the
	''' project, fetched by ProjectID and matched on ClientExtensionTypeID.
	''' </summary>
	Public Sub Refresh_ClientExtensionTypeGrid()
		With _cfg.Fields
			Try
				If .ProjectID.HasValue Then

					ClientExtensionTypeGrid_DATA.CacheItem = RENNONOR.DataLayer.ClientExtensionType_ByProjectID.Get(
						projectID:=.ProjectID
					)
					' A failed fetch throws before any permission or column change, leaving the
					' grid as it was while the screen is marked to abort.
					If Not ClientExtensionTypeGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ClientExtensionTypeGrid_DATA.CacheItem)

					.ClientExtensionTypeGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.OK

					Dim _lst = ClientExtensionTypeGrid_DATA.CacheItem.Data

					'-- add additional columns to support internal functionality
					'--
					_lst.Columns.Add(
						New DataColumn(Fields.ClientExtensionTypeGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}
					)
					' Same internal columns and defaults as the project-action grid, so error rows
					' from an earlier save can be copied back by ItemArray.
					_lst.Columns.Add(
						New DataColumn(Fields.ClientExtensionTypeGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
					)
					_lst.Columns.Add(
						New DataColumn(Fields.ClientExtensionTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
					)
					_lst.Columns.Add(
						New DataColumn(Fields.ClientExtensionTypeGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
					)
					_lst.Columns.Add(
						New DataColumn(Fields.ClientExtensionTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""}
					)

					'--
					'-- populate with data
					'--
					If .ClientExtensionTypeGrid.ErrorData IsNot Nothing Then
						' Gets entries for error rows whose ClientExtensionTypeID is no longer in
						' the fresh list.
						Dim failedToLoadDetail As New List(Of String)
						For Each row As DataRow In .ClientExtensionTypeGrid.ErrorData.Rows
							Dim PrimaryKey = row.Field(Of Integer?)(Fields.ClientExtensionTypeGrid_Columns.ClientExtensionTypeID.ColumnName)
							If PrimaryKey.HasValue Then

								'-- check whether the row still exists
								'--
								Dim matchedrows = From r As DataRow In _lst.Rows
									Where r.Field(Of Integer?)(Fields.ClientExtensionTypeGrid_Columns.ClientExtensionTypeID.ColumnName) = PrimaryKey
									Select r

								' Unmatched keys are reported in a message instead of being added
								' back as rows.
								If Not matchedrows.Any Then
									Dim errorText = row.Field(Of String)(Fields.ClientExtensionTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									failedToLoadDetail.Add($"{Fields.ClientExtensionTypeGrid_Columns.ClientExtensionTypeID.ColumnName}: {PrimaryKey}{vbCrLf}{If(errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf, "")}")
								Else
									' The first fresh row with the same key is overwritten with
									' the saved error row's values.
									_lst.Rows(_lst.Rows.IndexOf(matchedrows(0))).ItemArray = row.ItemArray
								End If

							Else
								'-- add deleted record on to the grid
								'--
								Dim _r = _lst.NewRow
								_r.ItemArray = row.ItemArray
								_lst.Rows.InsertAt(_r, 0)

							End If
						Next
						If failedToLoadDetail.Count > 0 Then
							Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, failedToLoadDetail.ToArray)}")
						End If
						' D when any error row landed on the grid, H when every one was unmatched.
						If .ClientExtensionTypeGrid.ErrorData.Rows.Count > failedToLoadDetail.Count Then
							Fields.ClientExtensionTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.D
						Else
							Fields.ClientExtensionTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.H
						End If
						.ClientExtensionTypeGrid.IsDirty = True
					Else
						Fields.ClientExtensionTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.H
						.ClientExtensionTypeGrid.IsDirty = False
					End If
					' Cleared so the next refresh does not merge the same error rows again.
					.ClientExtensionTypeGrid.ErrorData = Nothing
					.ClientExtensionTypeGrid.RefreshGrid(_lst)

					.ClientExtensionTypeGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.OK
				Else
					.ClientExtensionTypeGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.H
				End If

				.ClientExtensionTypeGrid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End With

	End Sub

#End Region

#Region "Project Related Grid"

	''' <summary>
	''' Same steps as Refresh_ProjectActionGrid for related projects. It passes both ClientID and
	''' ProjectID, so it depends on RefreshControls having loaded ClientID from the project record.
	''' </summary>
	Public Sub Refresh_Project_RelatedGrid()
		With _cfg.Fields
			Try
				If .ProjectID.HasValue Then

					Project_RelatedGrid_DATA.CacheItem = RENNONOR.DataLayer.Project_RelatedList.Get(
						clientID:=.ClientID,
						projectID:=.ProjectID
					)
					' A failed fetch throws here and is handled by the catch blocks below.
					If Not Project_RelatedGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(Project_RelatedGrid_DATA.CacheItem)

					.Project_RelatedGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.OK

					Dim _lst = Project_RelatedGrid_DATA.CacheItem.Data

					'-- add additional columns to support internal functionality
					'--
					_lst.Columns.Add(
						New DataColumn(Fields.Project_RelatedGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}
					)
					' Internal columns matching the other grids, so error rows keep the same
					' shape.
					_lst.Columns.Add(
						New DataColumn(Fields.Project_RelatedGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
					)
					_lst.Columns.Add(
						New DataColumn(Fields.Project_RelatedGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
					)
					_lst.Columns.Add(
						New DataColumn(Fields.Project_RelatedGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
					)
					_lst.Columns.Add(
						New DataColumn(Fields.Project_RelatedGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""}
					)

					'--
					'-- populate with data
					'--
					If .Project_RelatedGrid.ErrorData IsNot Nothing Then
						' Collects related-project error rows that cannot be placed back on the
						' grid.
						Dim failedToLoadDetail As New List(Of String)
						For Each row As DataRow In .Project_RelatedGrid.ErrorData.Rows
							' Rows in this grid are matched on their ProjectID column, which
							' identifies the related project, not necessarily the project shown on
							' this screen.
							Dim PrimaryKey = row.Field(Of Integer?)(Fields.Project_RelatedGrid_Columns.ProjectID.ColumnName)
							If PrimaryKey.HasValue Then

								'-- check whether the row still exists
								'--
								Dim matchedrows = From r As DataRow In _lst.Rows
									Where r.Field(Of Integer?)(Fields.Project_RelatedGrid_Columns.ProjectID.ColumnName) = PrimaryKey
									Select r

								If Not matchedrows.Any Then
									Dim errorText = row.Field(Of String)(Fields.Project_RelatedGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									failedToLoadDetail.Add($"{Fields.Project_RelatedGrid_Columns.ProjectID.ColumnName}: {PrimaryKey}{vbCrLf}{If(errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf, "")}")
								Else
									' The first related row with the same ProjectID takes the
									' error row's values.
									_lst.Rows(_lst.Rows.IndexOf(matchedrows(0))).ItemArray = row.ItemArray
								End If

							Else
								'-- add deleted record on to the grid
								'--
								Dim _r = _lst.NewRow
								_r.ItemArray = row.ItemArray
								_lst.Rows.InsertAt(_r, 0)

							End If
						Next
						If failedToLoadDetail.Count > 0 Then
							Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, failedToLoadDetail.ToArray)}")
						End If
						' The error-button column is D if at least one error row was placed on the
						' grid, otherwise H.
						If .Project_RelatedGrid.ErrorData.Rows.Count > failedToLoadDetail.Count Then
							Fields.Project_RelatedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.D
						Else
							Fields.Project_RelatedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.H
						End If
						.Project_RelatedGrid.IsDirty = True
					Else
						Fields.Project_RelatedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.H
						.Project_RelatedGrid.IsDirty = False
					End If
					' ErrorData is consumed here; it is cleared before the grid is refreshed.
					.Project_RelatedGrid.ErrorData = Nothing
					.Project_RelatedGrid.RefreshGrid(_lst)

					.Project_RelatedGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.OK
				Else
					.Project_RelatedGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.H
				End If

				.Project_RelatedGrid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End With

	End Sub

#End Region

#Region "Project Child Grid"

	''' <summary>
	''' Same steps as Refresh_ProjectActionGrid for child projects, fetched by ProjectID alone and
	''' matched on each child row's ProjectID column.
	''' </summary>
	Public Sub Refresh_Project_ChildGrid()
		With _cfg.Fields
			Try
				If .ProjectID.HasValue Then

					Project_ChildGrid_DATA.CacheItem = RENNONOR.DataLayer.Project_ChildList.Get(
						projectID:=.ProjectID
					)
					' Throws into the catch blocks below when the child list cannot be loaded.
					If Not Project_ChildGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(Project_ChildGrid_DATA.CacheItem)

					.Project_ChildGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.OK

					Dim _lst = Project_ChildGrid_DATA.CacheItem.Data

					'-- add additional columns to support internal functionality
					'--
					_lst.Columns.Add(
						New DataColumn(Fields.Project_ChildGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}
					)
					' Adds the same five internal columns used by every grid on this screen.
					_lst.Columns.Add(
						New DataColumn(Fields.Project_ChildGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
					)
					_lst.Columns.Add(
						New DataColumn(Fields.Project_ChildGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
					)
					_lst.Columns.Add(
						New DataColumn(Fields.Project_ChildGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
					)
					_lst.Columns.Add(
						New DataColumn(Fields.Project_ChildGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""}
					)

					'--
					'-- populate with data
					'--
					If .Project_ChildGrid.ErrorData IsNot Nothing Then
						' Lists error rows whose child project no longer appears in the fresh
						' list.
						Dim failedToLoadDetail As New List(Of String)
						For Each row As DataRow In .Project_ChildGrid.ErrorData.Rows
							Dim PrimaryKey = row.Field(Of Integer?)(Fields.Project_ChildGrid_Columns.ProjectID.ColumnName)
							If PrimaryKey.HasValue Then

								'-- check whether the row still exists
								'--
								Dim matchedrows = From r As DataRow In _lst.Rows
									Where r.Field(Of Integer?)(Fields.Project_ChildGrid_Columns.ProjectID.ColumnName) = PrimaryKey
									Select r

								If Not matchedrows.Any Then
									Dim errorText = row.Field(Of String)(Fields.Project_ChildGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									failedToLoadDetail.Add($"{Fields.Project_ChildGrid_Columns.ProjectID.ColumnName}: {PrimaryKey}{vbCrLf}{If(errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf, "")}")
								Else
									' The matched child row is replaced with the error row's full
									' set of values.
									_lst.Rows(_lst.Rows.IndexOf(matchedrows(0))).ItemArray = row.ItemArray
								End If

							Else
								'-- add deleted record on to the grid
								'--
								Dim _r = _lst.NewRow
								_r.ItemArray = row.ItemArray
								_lst.Rows.InsertAt(_r, 0)

							End If
						Next
						If failedToLoadDetail.Count > 0 Then
							Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, failedToLoadDetail.ToArray)}")
						End If
						' If any error row made it onto the grid, the error-button column gets D;
						' otherwise it gets H.
						If .Project_ChildGrid.ErrorData.Rows.Count > failedToLoadDetail.Count Then
							Fields.Project_ChildGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.D
						Else
							Fields.Project_ChildGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.H
						End If
						.Project_ChildGrid.IsDirty = True
					Else
						Fields.Project_ChildGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.H
						.Project_ChildGrid.IsDirty = False
					End If
					' Clearing here means the next refresh only shows newly recorded errors.
					.Project_ChildGrid.ErrorData = Nothing
					.Project_ChildGrid.RefreshGrid(_lst)

					.Project_ChildGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.OK
				Else
					.Project_ChildGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.H
				End If

				.Project_ChildGrid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End With

	End Sub

#End Region

#Region "ProjectQualityGrid"

	''' <summary>
	''' Same steps as Refresh_ProjectActionGrid for the project's quality records, fetched by
	''' ProjectID and matched on ProjectQualityID.
	''' </summary>
	Public Sub Refresh_ProjectQualityGrid()
		With _cfg.Fields
			Try
				If .ProjectID.HasValue Then

					ProjectQualityGrid_DATA.CacheItem = RENNONOR.DataLayer.ProjectQuality_List.Get(
						projectID:=.ProjectID
					)
					' Throws on a failed load, before the grid's permissions change.
					If Not ProjectQualityGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ProjectQualityGrid_DATA.CacheItem)

					.ProjectQualityGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.OK

					Dim _lst = ProjectQualityGrid_DATA.CacheItem.Data

					'-- add additional columns to support internal functionality
					'--
					_lst.Columns.Add(
						New DataColumn(Fields.ProjectQualityGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}
					)
					' Internal columns matching the other grids, with the same defaults.
					_lst.Columns.Add(
						New DataColumn(Fields.ProjectQualityGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
					)
					_lst.Columns.Add(
						New DataColumn(Fields.ProjectQualityGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
					)
					_lst.Columns.Add(
						New DataColumn(Fields.ProjectQualityGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
					)
					_lst.Columns.Add(
						New DataColumn(Fields.ProjectQualityGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""}
					)

					'--
					'-- populate with data
					'--
					If .ProjectQualityGrid.ErrorData IsNot Nothing Then
						' Gets quality error rows that no longer match a fresh row.
						Dim failedToLoadDetail As New List(Of String)
						For Each row As DataRow In .ProjectQualityGrid.ErrorData.Rows
							Dim PrimaryKey = row.Field(Of Integer?)(Fields.ProjectQualityGrid_Columns.ProjectQualityID.ColumnName)
							If PrimaryKey.HasValue Then

								'-- check whether the row still exists
								'--
								Dim matchedrows = From r As DataRow In _lst.Rows
									Where r.Field(Of Integer?)(Fields.ProjectQualityGrid_Columns.ProjectQualityID.ColumnName) = PrimaryKey
									Select r

								If Not matchedrows.Any Then
									Dim errorText = row.Field(Of String)(Fields.ProjectQualityGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									failedToLoadDetail.Add($"{Fields.ProjectQualityGrid_Columns.ProjectQualityID.ColumnName}: {PrimaryKey}{vbCrLf}{If(errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf, "")}")
								Else
									' Only the first matching quality row is overwritten.
									_lst.Rows(_lst.Rows.IndexOf(matchedrows(0))).ItemArray = row.ItemArray
								End If

							Else
								'-- add deleted record on to the grid
								'--
								Dim _r = _lst.NewRow
								_r.ItemArray = row.ItemArray
								_lst.Rows.InsertAt(_r, 0)

							End If
						Next
						If failedToLoadDetail.Count > 0 Then
							Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, failedToLoadDetail.ToArray)}")
						End If
						' D while at least one error row is displayed, H when none could be shown.
						If .ProjectQualityGrid.ErrorData.Rows.Count > failedToLoadDetail.Count Then
							Fields.ProjectQualityGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.D
						Else
							Fields.ProjectQualityGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.H
						End If
						.ProjectQualityGrid.IsDirty = True
					Else
						Fields.ProjectQualityGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.H
						.ProjectQualityGrid.IsDirty = False
					End If
					' Cleared before RefreshGrid so these error rows are merged only once.
					.ProjectQualityGrid.ErrorData = Nothing
					.ProjectQualityGrid.RefreshGrid(_lst)

					.ProjectQualityGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.OK
				Else
					.ProjectQualityGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.H
				End If

				.ProjectQualityGrid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End With

	End Sub

#End Region

#Region "Legacy Project Grid"

	''' <summary>
	''' Same steps as Refresh_ProjectActionGrid for legacy projects. Of the nine filters it sets
	''' only ClientID and ProjectID, leaving every other filter Nothing. Rows are matched on
	''' LegacyProjectID.
	''' </summary>
	Public Sub Refresh_LegacyProjectGrid()
		With _cfg.Fields
			Try
				If .ProjectID.HasValue Then
					LegacyProjectGrid_DATA.CacheItem = RENNONOR.DataLayer.LegacyProject_List.Get(
						clientBoxID:=Nothing,
						clientID:=.ClientID,
						fromDate:=Nothing,
						legacyProjectID:=Nothing,
						legacyProjectTypeID:=Nothing,
						projectID:=.ProjectID,
						projectTypeID:=Nothing,
						toDate:=Nothing,
						userID:=Nothing
					)
					' A failed load throws into the catch blocks, which set abort-and-close.
					If Not LegacyProjectGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(LegacyProjectGrid_DATA.CacheItem)

					.LegacyProjectGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.OK

					Dim _lst = LegacyProjectGrid_DATA.CacheItem.Data

					'-- add additional columns to support internal functionality
					'--
					_lst.Columns.Add(
						New DataColumn(Fields.LegacyProjectGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}
					)
					' Adds the same internal columns as the other grids, so ErrorData rows line up
					' with this table.
					_lst.Columns.Add(
						New DataColumn(Fields.LegacyProjectGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
					)
					_lst.Columns.Add(
						New DataColumn(Fields.LegacyProjectGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
					)
					_lst.Columns.Add(
						New DataColumn(Fields.LegacyProjectGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
					)
					_lst.Columns.Add(
						New DataColumn(Fields.LegacyProjectGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""}
					)

					'--
					'-- populate with data
					'--
					If .LegacyProjectGrid.ErrorData IsNot Nothing Then
						' Gets error rows whose LegacyProjectID is missing from the fresh list.
						Dim failedToLoadDetail As New List(Of String)
						For Each row As DataRow In .LegacyProjectGrid.ErrorData.Rows
							Dim PrimaryKey = row.Field(Of Integer?)(Fields.LegacyProjectGrid_Columns.LegacyProjectID.ColumnName)
							If PrimaryKey.HasValue Then

								'-- check whether the row still exists
								'--
								Dim matchedrows = From r As DataRow In _lst.Rows
									Where r.Field(Of Integer?)(Fields.LegacyProjectGrid_Columns.LegacyProjectID.ColumnName) = PrimaryKey
									Select r

								If Not matchedrows.Any Then
									Dim errorText = row.Field(Of String)(Fields.LegacyProjectGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									failedToLoadDetail.Add($"{Fields.LegacyProjectGrid_Columns.LegacyProjectID.ColumnName}: {PrimaryKey}{vbCrLf}{If(errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf, "")}")
								Else
									' The matching legacy row takes all values from the error row,
									' including its error text.
									_lst.Rows(_lst.Rows.IndexOf(matchedrows(0))).ItemArray = row.ItemArray
								End If

							Else
								'-- add deleted record on to the grid
								'--
								Dim _r = _lst.NewRow
								_r.ItemArray = row.ItemArray
								_lst.Rows.InsertAt(_r, 0)

							End If
						Next
						If failedToLoadDetail.Count > 0 Then
							Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, failedToLoadDetail.ToArray)}")
						End If
						' D if any error row is now on the grid, otherwise H.
						If .LegacyProjectGrid.ErrorData.Rows.Count > failedToLoadDetail.Count Then
							Fields.LegacyProjectGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.D
						Else
							Fields.LegacyProjectGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.H
						End If
						.LegacyProjectGrid.IsDirty = True
					Else
						Fields.LegacyProjectGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.H
						.LegacyProjectGrid.IsDirty = False
					End If
					' Cleared so the error rows are not merged again on the next refresh.
					.LegacyProjectGrid.ErrorData = Nothing
					.LegacyProjectGrid.RefreshGrid(_lst)

					.LegacyProjectGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.OK
				Else
					.LegacyProjectGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.H
				End If

				.LegacyProjectGrid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End With

	End Sub

#End Region

	''' <summary>
	''' Returns the loaded ProjectAndAffliationFullName. It is Nothing before the first
	''' RefreshControls and after the first-pass reset when no project is loaded.
	''' </summary>
	Public Function GetScreenSubTitle() As String
		With _cfg.Fields
			Return .ProjectAndAffliationFullName
		End With
	End Function

	''' <summary>
	''' Returns True when no validation messages were collected. Otherwise it shows all messages in
	''' one box, joined by line breaks, and returns False.
	''' </summary>
	Public Function Main_PreSave() As Boolean
		With _cfg.Fields

			Dim validationErrors As New List(Of String)

			If validationErrors.Count > 0 Then Helpers.MessageBoxHelper.ShowOK($"{String.Join(vbCrLf, validationErrors.ToArray)}")

			Return validationErrors.Count = 0
		End With
	End Function

#Region "Save Functions"

	''' <summary>
	''' Saves only AssignedToUID for the current ProjectID and returns the result's Success by
	''' assigning to the function name. HasRowVersionValidation is copied to the configuration
	''' whether the save succeeds or fails.
	''' </summary>
	Public Function Main_Save() As Boolean
		With _cfg.Fields
			Dim result = RENNONOR.DataLayer.Project_AssignedToUID.Save(.AssignedToUID, .ProjectID)
			If result.Success Then
				' The returned value becomes ProjectID, and later refreshes reload by this ID
				' because the first-pass reset is skipped once the configuration is initialised.
				.ProjectID = result.ReturnValue
				IsDirty = False
			Else
				' Only failures that are not validation failures are logged; the user message is
				' shown in every failure case.
				If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
				Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
			End If
			_cfg.HasRowVersionValidation = result.HasRowVersionValidation
			Main_Save = result.Success
		End With
	End Function

#End Region

#Region "Grid Save Functions"

	''' <summary>
	''' Deletes every row whose IsDeleted flag is set and counts successes and failures. Each failed
	''' row is copied into ErrorData with its error text and flag, so Refresh_ProjectActionGrid can
	''' merge it back. When the grid is not dirty, nothing is deleted, the counts are not reset, and
	''' IsSuccess is returned as it stands.
	''' </summary>
	Public Function ProjectActionGrid_Save() As Boolean
		With _cfg.Fields
			If .ProjectActionGrid.IsDirty Then
				.ProjectActionGrid.ResetCounts()

				'-- start by deleting
				'--
				For Each deletedRow In (From row In .ProjectActionGrid.Data Where row.Field(Of Boolean?)(Fields.ProjectActionGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault Select row)
					Dim result = RENNONOR.DataLayer.ProjectAction.Delete(
						deletedRow.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.ProjectAction_List.Fields.PROJECTACTIONID)
					)
					If Not result.Success Then
						If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
						' The error text and flag are written onto the row before it is imported,
						' so the copy in ErrorData carries them.
						deletedRow.SetField(Fields.ProjectActionGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage())
						deletedRow.SetField(Fields.ProjectActionGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
						' DataTable.Clone copies only the column structure, so ErrorData starts
						' empty with the grid's columns and is created once, on the first failure.
						If .ProjectActionGrid.ErrorData Is Nothing Then .ProjectActionGrid.ErrorData = .ProjectActionGrid.Data.Clone
						' ImportRow adds a copy of the failed row to ErrorData.
						.ProjectActionGrid.ErrorData.ImportRow(deletedRow)
						.ProjectActionGrid.ErrorCount += 1
					Else
						.ProjectActionGrid.SuccessCount += 1
					End If
				Next

			End If

			' Returns the grid's IsSuccess after the counts above have been updated, or straight
			' away when the grid was not dirty.
			Return .ProjectActionGrid.IsSuccess
		End With
	End Function

#End Region

End Class

End Namespace
