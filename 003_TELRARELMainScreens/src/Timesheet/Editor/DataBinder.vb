Option Explicit On
Option Infer Off


Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.EventArguments
Imports TELRAREL.Common.Extensions
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Screens.DataLoader.Classes
Imports TELRAREL.Common.Screens.DataLoader.Enums
Imports TELRAREL.Common.Settings
Imports TELRAREL.Common.Structures
Imports Telerik.WinControls.UI

Namespace Timesheet.Editor

Public Class DataBinder

	'START OF PERSIST DECLARATIONS
	Private ReadOnly _cfg As Configuration
	Public Property IsDirty As Boolean = False
	'END OF PERSIST DECLARATIONS


	Sub New(configuration As Configuration)
		'MUST BE PERSIST - LEAVE BY HAND
		_cfg = configuration
		IsDirty = False
	End Sub


	Private Sub LoadScreenData()
		'THIS FUNCTION IS CALLED WHEN THE SCREEN NEEDS TO LOAD THE MAIN RECORD FOR A FIND_RECORD SCREEN.
		'POSSIBLE CALL POINTS: BEFORE_REFRESH (FIND_RECORD), AFTER_OPEN (SINGLE_RECORD), AND BEFORE_FIND_RECORD_EXECUTE.
		'TYPICALLY CALLED BEFORE REFRESHCONTROLS, IF A SCREEN LEVEL RECORD IS TO BE LOADED.
		With _cfg.Fields
			If .TimesheetID IsNot Nothing Then

				Dim result As CacheItem = RENNONOR.DataLayer.Timesheet.Get(.TimesheetID)

				' Handle result
				If Not result.Success Then
					Throw New ScreenDataException(result, False, False)
				End If

				' A timesheet ID must match exactly one row. Zero or several rows raise an error
				' flagged differently from a failed call.
				If Not result.IsSingleRow Then
					Throw New ScreenDataException(result, True, False)
				End If

				'LOAD CACHELINE
				ScreenData.CacheItem = result

			Else
				' With no ID the cached record is cleared, so nothing from a previous entry is
				' read.
				ScreenData.CacheItem = Nothing
			End If
		End With
	End Sub


	Public Sub RefreshControls()

		With _cfg.Fields

			' Events are suppressed while values are assigned in code, so change handlers do not
			' run for them. Every normal exit below must set this back to False.
			WFSV.IsSuppressEvents = True

			' Values are cleared and spawn defaults applied only on first initialisation. Later
			' refreshes keep what the controls already hold.
			If _cfg.IsInitialised = False Then

				'entity not initialised - load initial values for initialisation

				'BELOW CLEARS OUT ANY VALUES ON INTIIAL INITIALISATION. YOU CAN ALSO 
				'CALL THIS LINE FROM A DIFFERENT EVENT PROC IF YOU DON'T WANT 
				'VALUES TO PERSIST WHEN COMING BACK INTO A SCREEN.

				.TimesheetID = Nothing
				.ClientID = Nothing
				.CostCentreIDComboBox.SelectedValue = Nothing
				.TeamMemberUIDComboBox.SelectedValue = Nothing
				.TimesheetDateDatePicker.Value = Nothing
				.TimesheetHoursTextBox.Value = Nothing
				.TimesheetSubTypeIDComboBox.SelectedValue = Nothing
				.TimesheetTypeIDComboBox.SelectedValue = Nothing
				.IsInternal = False
				.IsProject = False
				.ProjectIDComboBox.SelectedValue = Nothing

				'FOR FIND RECORD SCREENS INITIALISE PROPERTY VALUES HERE
				.TimesheetID = _cfg.SpawnParameters.TimesheetID

			End If

			'LOAD SCREEN DATA

			LoadScreenData()

			If _cfg.IsAbortAndClose Then
				' This early exit must also restore events, or the screen would stay with its
				' events suppressed.
				WFSV.IsSuppressEvents = False
				Exit Sub
			End If

			' The client comes from the loaded record, not from a control. It must be set before
			' ClientIDSelector_SetDisplayValue and before the project list is loaded below, since
			' both read .ClientID.
			If .TimesheetID IsNot Nothing Then .ClientID = ScreenData.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Timesheet.Fields.CLIENTID, True)


			'REFRESH CONTROLS

			If .TimesheetID Is Nothing AndAlso _cfg.IsInitialised = False Then .ClientID = _cfg.SpawnParameters.ClientID

			ClientIDSelector_SetDisplayValue()


			' Load combo box ScreenData and assign to Configuration control

			ScreenData.CostCentreIDComboBox_CACHEITEM = RENNONOR.DataLayer.CostCentre.Get(.TimesheetID Is Nothing)
			If Not ScreenData.CostCentreIDComboBox_CACHEITEM.Success Then
				Throw New ScreenDataException(ScreenData.CostCentreIDComboBox_CACHEITEM, False, False)
			End If
			.CostCentreIDComboBox.Initialize(ScreenData.CostCentreIDComboBox_CACHEITEM.Data, CostCentre.Fields.COSTCENTREID, CostCentre.Fields.COSTCENTRENAME)
			If .TimesheetID IsNot Nothing Then .CostCentreIDComboBox.SelectedValue = ScreenData.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Timesheet.Fields.COSTCENTREID, True)


			' Load combo box ScreenData and assign to Configuration control

			ScreenData.TeamMemberUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, .TimesheetID Is Nothing)
			If Not ScreenData.TeamMemberUIDComboBox_CACHEITEM.Success Then
				Throw New ScreenDataException(ScreenData.TeamMemberUIDComboBox_CACHEITEM, False, False)
			End If
			.TeamMemberUIDComboBox.Initialize(ScreenData.TeamMemberUIDComboBox_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUSERID, DBUser_SimpleList.Fields.DISPLAYNAME)
			If .TimesheetID IsNot Nothing Then .TeamMemberUIDComboBox.SelectedValue = ScreenData.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Timesheet.Fields.TEAMMEMBERUID, True)

			' New entries default to the current user and, below, to the system date.
			If .TimesheetID Is Nothing AndAlso _cfg.IsInitialised = False Then .TeamMemberUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID

			If .TimesheetID IsNot Nothing Then .TimesheetDateDatePicker.Value = ScreenData.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.Timesheet.Fields.TIMESHEETDATE, True)
			If .TimesheetID Is Nothing AndAlso _cfg.IsInitialised = False Then .TimesheetDateDatePicker.Value = RENNONOR.SysDate

			If .TimesheetID IsNot Nothing Then .TimesheetHoursTextBox.Value = ScreenData.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.Timesheet.Fields.TIMESHEETHOURS, True)


			' Load combo box ScreenData and assign to Configuration control

			ScreenData.TimesheetSubTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TimesheetSubType.Get()
			If Not ScreenData.TimesheetSubTypeIDComboBox_CACHEITEM.Success Then
				Throw New ScreenDataException(ScreenData.TimesheetSubTypeIDComboBox_CACHEITEM, False, False)
			End If
			.TimesheetSubTypeIDComboBox.Initialize(ScreenData.TimesheetSubTypeIDComboBox_CACHEITEM.Data, TimesheetSubType.Fields.TIMESHEETSUBTYPEID, TimesheetSubType.Fields.TIMESHEETSUBTYPENAME)
			If .TimesheetID IsNot Nothing Then .TimesheetSubTypeIDComboBox.SelectedValue = ScreenData.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Timesheet.Fields.TIMESHEETSUBTYPEID, True)


			' Load combo box ScreenData and assign to Configuration control

			ScreenData.TimesheetTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TimesheetType.Get(, True)
			If Not ScreenData.TimesheetTypeIDComboBox_CACHEITEM.Success Then
				Throw New ScreenDataException(ScreenData.TimesheetTypeIDComboBox_CACHEITEM, False, False)
			End If
			.TimesheetTypeIDComboBox.Initialize(ScreenData.TimesheetTypeIDComboBox_CACHEITEM.Data, TimesheetType.Fields.TIMESHEETTYPEID, TimesheetType.Fields.TIMESHEETTYPENAME)
			If .TimesheetID IsNot Nothing Then .TimesheetTypeIDComboBox.SelectedValue = ScreenData.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Timesheet.Fields.TIMESHEETTYPEID, True)

			If .TimesheetID Is Nothing AndAlso _cfg.IsInitialised = False Then .TimesheetTypeIDComboBox.SelectedValue = _cfg.SpawnParameters.TimesheetTypeID

			If .TimesheetID IsNot Nothing Then .IsInternal = ScreenData.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Timesheet.Fields.ISINTERNAL, True)
			' A new entry has no stored flag, so it is read from the selected timesheet type's own
			' record. This must follow the spawn default for the type above, or the flag would
			' miss that default.
			If .TimesheetID Is Nothing Then If .TimesheetTypeIDComboBox.SelectedValue IsNot Nothing Then .IsInternal = RENNONOR.DataLayer.TimesheetType.Get(.TimesheetTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(TimesheetType.Fields.ISINTERNAL, True)
			If .IsInternal Then
				.TimesheetSubTypeIDComboBox_Label.Caption = "Internal Task Type: *"
			Else
				.TimesheetSubTypeIDComboBox_Label.Caption = "Internal Task Type: "
			End If

			If .TimesheetID IsNot Nothing Then .IsProject = ScreenData.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Timesheet.Fields.ISPROJECT, True)
			' Same rule as IsInternal: a stored entry keeps its saved flag, and a new one takes it
			' from the chosen type. When no type is selected the flag stays as it was.
			If .TimesheetID Is Nothing Then If .TimesheetTypeIDComboBox.SelectedValue IsNot Nothing Then .IsProject = RENNONOR.DataLayer.TimesheetType.Get(.TimesheetTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(TimesheetType.Fields.ISPROJECT, True)
			If .IsProject Then
				.ClientIDSelector_Label.Caption = "Client: *"
			Else
				.ClientIDSelector_Label.Caption = "Client: "
			End If
			If .IsProject Then
				.ProjectIDComboBox_Label.Caption = "Project: *"
			Else
				.ProjectIDComboBox_Label.Caption = "Project: "
			End If
			' The project list depends on the client. With no client the project combo is hidden
			' and no list is fetched.
			If .ClientID IsNot Nothing Then
				.ProjectIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Read
				ScreenData.ProjectIDComboBox_CACHEITEM = RENNONOR.DataLayer.Project_CurrentSimpleList.Get(.ClientID)
				If Not ScreenData.ProjectIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(ScreenData.ProjectIDComboBox_CACHEITEM, False, False)
				End If
				.ProjectIDComboBox.Initialize(ScreenData.ProjectIDComboBox_CACHEITEM.Data, Project_CurrentSimpleList.Fields.PROJECTID, Project_CurrentSimpleList.Fields.PROJECTFULLNAME)
			Else
				.ProjectIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Invisible
			End If
			' The selected value is assigned after Initialize, so it is matched against the list
			' just loaded.
			If .TimesheetID IsNot Nothing Then .ProjectIDComboBox.SelectedValue = ScreenData.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Timesheet.Fields.PROJECTID, True)
			If .TimesheetID Is Nothing AndAlso _cfg.IsInitialised = False Then .ProjectIDComboBox.SelectedValue = _cfg.SpawnParameters.ProjectID


			WFSV.IsSuppressEvents = False
			' Cleared after filling, so values loaded or defaulted here do not count as user
			' edits.
			IsDirty = False

		End With
	End Sub


	Public Sub SetControlInitialValues()
		With _cfg.Fields
			.TimesheetDateDatePicker.InitialValue = .TimesheetDateDatePicker.Value
		End With
	End Sub


	Public Sub ClientIDSelector_SetDisplayValue()

		' Assigns the title from the item in the list that has the same primary key 
		' as the value stored in the variable (synchronises the display values)

		' This technique looks up the value of the title from the primary key in the database.
		'
		' THIS TECHNIQUE SHOULD ONLY BE USED TO LOOK UP VALUES ON A LARGE SEARCH SCREEN.
		' THIS LOGIC IS REQUIRED IF THERE IS A WHERE CLAUSE CONTROL ON THE SCREEN THAT ALLOWS PRIMARY KEY VALUES THAT ARE NOT IN THE DROPDOWN LIST TO BE SELECTED.


		With _cfg.Fields
			If .ClientID IsNot Nothing Then

				' Populate display data
				Dim result As CacheItem = RENNONOR.DataLayer.Client_Search.Get(, .ClientID)

				' Handle result
				If Not result.Success Then
					Throw New ScreenDataException(result, False, False)
				End If

				' Handle Dataset Results
				' Set dropdown server selector control title to the value in the database
				If Not result.IsEmpty Then
					' Only the first row's client name is used. An empty result clears the
					' display.
					.ClientIDSelector.Value = result.Data.Rows(0).Field(Of String)(Client_Search.Fields.CLIENTNAME)
				Else
					.ClientIDSelector.Value = Nothing
				End If
			Else
				.ClientIDSelector.Value = Nothing
			End If
		End With
	End Sub


	Public Function Main_PreSave() As Boolean

		With _cfg.Fields

			Dim messageList As New List(Of String)

			' An empty hours value passes this check. Only a value below MinValue fails, e.g. 0.25
			' against a minimum of 0.5.
			If .TimesheetHoursTextBox.Value IsNot Nothing AndAlso .TimesheetHoursTextBox.Value < .TimesheetHoursTextBox.MinValue Then
				messageList.Add($"* Timesheet Hours is less than the minimum value ({ .TimesheetHoursTextBox.MinValue})")
			End If

			' All messages are shown together, one per line, in a single box.
			If messageList.Count > 0 Then

				MessageBoxHelper.ShowOK(String.Join(ControlChars.CrLf, messageList), False)

			End If

			' Returns True only when no check failed.
			Return messageList.Count = 0

		End With

	End Function


	Public Function Main_Save() As Boolean

		Dim result As ProcResult
		With _cfg.Fields

			'This saves changes to a single entity
			result = RENNONOR.DataLayer.Timesheet.Save(.CostCentreIDComboBox.SelectedValue, .ProjectIDComboBox.SelectedValue, .TeamMemberUIDComboBox.SelectedValue, .TimesheetDateDatePicker.Value, DirectCast(.TimesheetHoursTextBox.Value, Decimal?), .TimesheetID, .TimesheetTypeIDComboBox.SelectedValue, .TimesheetSubTypeIDComboBox.SelectedValue)

			' Handle Result
			If result.Success Then
				' A new entry takes the ID returned by the save, so later saves and deletes pass
				' this ID.
				.TimesheetID = result.ReturnValue
				IsDirty = False
			Else
				' Only non-validation failures are logged. The user message is shown in both
				' cases.
				If result.IsNotValidation Then
					MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Timesheet\Timesheet.Editor\DataBinder.vb", NameOf(Main_Save))
				End If
				MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
			End If
			' Copied whether or not the save succeeded.
			_cfg.HasRowVersionValidation = result.HasRowVersionValidation

		End With

		Return result.Success

	End Function


	''' <summary>
	''' Deletes the entry with the current TimesheetID. On failure the message is shown and False is
	''' returned.
	''' </summary>
	Public Function Delete() As Boolean
		Dim result As ProcResult
		With _cfg.Fields

			' Call DataLayer
			result = RENNONOR.DataLayer.Timesheet.Delete(.TimesheetID)

			' Handle result
			If result.Success Then
				Return True
			Else
				If result.IsNotValidation Then
					MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\Timesheet\Timesheet.Editor\DataBinder.vb", NameOf(Delete))
				End If
				MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
				Return False
			End If

		End With
	End Function


End Class

End Namespace
