' Loads one team leave record into the editor's controls, checks it and writes it back or deletes
' it. RefreshControls clears the fields on first load, then calls LoadScreenData to cache the
' record when a TeamLeaveID is set. It then fills each combo box from its own lookup and either
' copies the stored values or applies defaults for a new record. The holiday list depends on the
' leave year and location, and a new record's dates come from the chosen holiday, so the fill
' order matters. Main_PreSave validates before Main_Save writes, and WFSV.IsSuppressEvents stays
' set during the refresh and is cleared on every exit path.
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers

Namespace TeamLeave.Editor
Public Class DataBinder

  ''' <summary>
  ''' Shared screen configuration, which supplies the field holders, the spawn parameters and the
  ''' IsInitialised, IsAbortAndClose and HasRowVersionValidation flags.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Are there any unsaved changes?
  ''' <para>This is available so the screens exit processing can prompt the user on how to handle unsaved changes.</para>
  ''' </summary>
  Public Property IsDirty As Boolean = False

  Public Sub New(configuration As Configuration)
    _cfg = configuration
    Me.IsDirty = False
  End Sub

#Region "Methods - LoadScreenData..."

  ''' <summary>
  ''' Caches the record only when TeamLeaveID is set and clears the cache otherwise, so a new record
  ''' sees no stale data. A failed fetch throws ScreenDataException, and so does a result that is
  ''' not a single row; the second argument tells these two cases apart.
  ''' </summary>
  Private Sub LoadScreenData()
    With _cfg.Fields
      If .TeamLeaveID IsNot Nothing Then
        Dim ci = RENNONOR.DataLayer.TeamLeave.Get(.TeamLeaveID)
        If Not ci.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(ci, False)
        If Not ci.IsSingleRow Then Throw New TELRAREL.Common.Structures.ScreenDataException(ci, True)
        SCREENDATA.CacheItem = ci
      Else
        SCREENDATA.CacheItem = Nothing
      End If
    End With
  End Sub

#End Region

#Region "Methods - RefreshControls..."

  ''' <summary>
  ''' Defaults for a new record are applied only while IsInitialised is False, so running this again
  ''' after initialisation keeps what the user has entered.
  ''' </summary>
  Public Sub RefreshControls()
    With _cfg.Fields
      WFSV.IsSuppressEvents = True
      Try

      ' On first load every bound value is reset before TeamLeaveID is taken from the spawn
      ' parameters; a Nothing ID means a new record.
      If Not _cfg.IsInitialised Then
        .ApprovedByUID = Nothing
        .TeamLeaveID = Nothing
        .LeaveTypeIDComboBox.SelectedValue = Nothing
        .LeaveYearComboBox.SelectedValue = Nothing
        .NoOfHoursTextBox.Value = Nothing
        .RequestDateDatePicker.Value = Nothing
        .TeamMemberUIDComboBox.SelectedValue = Nothing
        .LocationID = Nothing
        .TeamHolidayIDComboBox.SelectedValue = Nothing
        .FromDateDatePicker.Value = Nothing
        .ToDateDatePicker.Value = Nothing

        'USER VARS INITIAL VALUES
        .TeamLeaveID = _cfg.SpawnParameters.TeamLeaveID
      End If

      LoadScreenData()
      ' This early exit skips the reset at the end of the Try, so events must be re-enabled here.
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      'MAIN PANEL...
      If .TeamLeaveID IsNot Nothing Then .ApprovedByUID = SCREENDATA.CacheItem.GetSingleValue(Silos.TeamLeave.Fields.APPROVEDBYUID)

      ' Each lookup follows the same pattern: fetch it, throw on failure, initialise the combo
      ' with its value and display columns, then select the stored value for an existing record.
      SCREENDATA.LeaveTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TeamLeaveType.Get
      If Not SCREENDATA.LeaveTypeIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.LeaveTypeIDComboBox_CACHEITEM)
      .LeaveTypeIDComboBox.Initialize(SCREENDATA.LeaveTypeIDComboBox_CACHEITEM.Data, Silos.TeamLeaveType.Fields.LEAVETYPEID, Silos.TeamLeaveType.Fields.LEAVETYPENAME)
      If .TeamLeaveID IsNot Nothing Then .LeaveTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Silos.TeamLeave.Fields.LEAVETYPEID)

      ' Year is both the value and the display text. A new record defaults to the year of
      ' RENNONOR.SysDate, and the null-conditional gives Nothing if SysDate is Nothing.
      SCREENDATA.LeaveYearComboBox_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(, , , , , , , , , , )
      If Not SCREENDATA.LeaveYearComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.LeaveYearComboBox_CACHEITEM)
      .LeaveYearComboBox.Initialize(SCREENDATA.LeaveYearComboBox_CACHEITEM.Data, Silos.CalendarYear.Fields.CALENDARYEAR, Silos.CalendarYear.Fields.CALENDARYEAR)
      If .TeamLeaveID IsNot Nothing Then .LeaveYearComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Silos.TeamLeave.Fields.LEAVEYEAR)
      If .TeamLeaveID Is Nothing AndAlso Not _cfg.IsInitialised Then .LeaveYearComboBox.SelectedValue = RENNONOR.SysDate?.Year

      If .TeamLeaveID IsNot Nothing Then .NoOfHoursTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Silos.TeamLeave.Fields.NOOFHOURS)

      If .TeamLeaveID IsNot Nothing Then .RequestDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Silos.TeamLeave.Fields.REQUESTDATE)
      If .TeamLeaveID Is Nothing AndAlso Not _cfg.IsInitialised Then .RequestDateDatePicker.Value = RENNONOR.SysDate

      ' The third argument is True only when creating a record, so the user list is fetched
      ' differently for new and existing records. A new record defaults to the current user.
      SCREENDATA.TeamMemberUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(, , .TeamLeaveID Is Nothing)
      If Not SCREENDATA.TeamMemberUIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.TeamMemberUIDComboBox_CACHEITEM)
      .TeamMemberUIDComboBox.Initialize(SCREENDATA.TeamMemberUIDComboBox_CACHEITEM.Data, Silos.DBUser_SimpleList.Fields.DBUSERID, Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
      If .TeamLeaveID IsNot Nothing Then .TeamMemberUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Silos.TeamLeave.Fields.TEAMMEMBERUID)
      If .TeamLeaveID Is Nothing AndAlso Not _cfg.IsInitialised Then .TeamMemberUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID

      ' LocationID is held as a field rather than a control. An existing record takes it from the
      ' stored row, and a new one takes it from the selected team member's user row.
      If .TeamLeaveID IsNot Nothing Then .LocationID = SCREENDATA.CacheItem.GetSingleValue(Silos.TeamLeave.Fields.LOCATIONID)
      If .TeamLeaveID Is Nothing AndAlso .TeamMemberUIDComboBox.SelectedValue IsNot Nothing Then .LocationID = RENNONOR.DataLayer.DBUser_SimpleList.Get(.TeamMemberUIDComboBox.SelectedValue).GetSingleValue(Silos.DBUser_SimpleList.Fields.LOCATIONID)

      ' The holiday list needs both a year and a location. If either is missing, the combo is
      ' hidden and disabled and is not repopulated in this pass.
      If .LeaveYearComboBox.SelectedValue IsNot Nothing And .LocationID IsNot Nothing Then
        .TeamHolidayIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Update
        SCREENDATA.TeamHolidayIDComboBox_CACHEITEM = RENNONOR.DataLayer.TeamHoliday_List.Get(.LeaveYearComboBox.SelectedValue, .LocationID)
        If Not SCREENDATA.TeamHolidayIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.TeamHolidayIDComboBox_CACHEITEM)
        .TeamHolidayIDComboBox.Initialize(SCREENDATA.TeamHolidayIDComboBox_CACHEITEM.Data, Silos.TeamHoliday_List.Fields.TEAMHOLIDAYID, Silos.TeamHoliday_List.Fields.HOLIDAYFULLNAME)
      Else
        .TeamHolidayIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.HideAndDisable
      End If
      ' The stored holiday is selected whichever branch above ran.
      If .TeamLeaveID IsNot Nothing Then .TeamHolidayIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Silos.TeamLeave.Fields.TEAMHOLIDAYID)

      If .TeamLeaveID IsNot Nothing Then .FromDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Silos.TeamLeave.Fields.FROMDATE)
      ' For a new record with a holiday selected, the From and To dates are both set to that
      ' holiday's date, which gives a one-day leave.
      If .TeamLeaveID Is Nothing AndAlso .TeamHolidayIDComboBox.SelectedValue IsNot Nothing Then .FromDateDatePicker.Value = RENNONOR.DataLayer.TeamHoliday.Get(.TeamHolidayIDComboBox.SelectedValue).GetSingleValue(Silos.TeamHoliday.Fields.HOLIDAYDATE)

      If .TeamLeaveID IsNot Nothing Then .ToDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Silos.TeamLeave.Fields.TODATE)
      If .TeamLeaveID Is Nothing AndAlso .TeamHolidayIDComboBox.SelectedValue IsNot Nothing Then .ToDateDatePicker.Value = RENNONOR.DataLayer.TeamHoliday.Get(.TeamHolidayIDComboBox.SelectedValue).GetSingleValue(Silos.TeamHoliday.Fields.HOLIDAYDATE)

      ' Every value set above came from the store or from defaults, so the screen starts clean.
      WFSV.IsSuppressEvents = False
      Me.IsDirty = False
      Catch
        WFSV.IsSuppressEvents = False
        Throw
      End Try
    End With
  End Sub

#End Region

#Region "Methods - SetControlInitialValues..."

  ''' <summary>
  ''' Records the current values of the three date pickers as their initial values. Call this after
  ''' RefreshControls has filled them.
  ''' </summary>
  Public Sub SetControlInitialValues()
    With _cfg.Fields
      .RequestDateDatePicker.InitialValue = .RequestDateDatePicker.Value
      .FromDateDatePicker.InitialValue = .FromDateDatePicker.Value
      .ToDateDatePicker.InitialValue = .ToDateDatePicker.Value
    End With
  End Sub

#End Region

#Region "Methods - Main_PreSave..."

  ''' <summary>
  ''' Collects all validation messages, shows them in a single box joined by line breaks, and
  ''' returns True only when there are none. The hours check is skipped when the field is empty.
  ''' </summary>
  Public Function Main_PreSave() As Boolean
    With _cfg.Fields
      Dim errs As New List(Of String)

      If .NoOfHoursTextBox.Value IsNot Nothing Then
        If .NoOfHoursTextBox.Value < .NoOfHoursTextBox.MinValue Then errs.Add($"* No of Hours Per Day is less than the minimum value ({ .NoOfHoursTextBox.MinValue})")
      End If

      If errs.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errs))
      Return errs.Count = 0
    End With
  End Function

#End Region

#Region "Methods - Main_Save..."

  ''' <summary>
  ''' Sends every control value along with TeamLeaveID. On success the returned ID replaces
  ''' TeamLeaveID, so a newly created record is updated, not created again, on the next save.
  ''' </summary>
  Public Function Main_Save() As Boolean
    With _cfg.Fields
      Dim pr As Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.TeamLeave.Save(FromDate:=.FromDateDatePicker.Value, LeaveTypeID:=.LeaveTypeIDComboBox.SelectedValue, RequestDate:=.RequestDateDatePicker.Value, TeamLeaveID:=.TeamLeaveID, TeamMemberUID:=.TeamMemberUIDComboBox.SelectedValue, ToDate:=.ToDateDatePicker.Value, LeaveYear:=.LeaveYearComboBox.SelectedValue, TeamHolidayID:=.TeamHolidayIDComboBox.SelectedValue, NoOfHours:=.NoOfHoursTextBox.Value)
      If pr.Success Then
        .TeamLeaveID = pr.ReturnValue
        Me.IsDirty = False
      Else
        ' Only non-validation failures are logged, but the user sees the message in either case.
        If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage)
      End If
      ' This flag is copied whether or not the save succeeded.
      _cfg.HasRowVersionValidation = pr.HasRowVersionValidation
      Return pr.Success
    End With
  End Function

#End Region

#Region "Methods - Delete..."

  ''' <summary>
  ''' Deletes the record by TeamLeaveID and handles failures the same way as Main_Save. IsDirty is
  ''' not changed.
  ''' </summary>
  Public Function Delete() As Boolean
    With _cfg.Fields
      Dim pr As Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.TeamLeave.Delete(.TeamLeaveID)
      If pr.Success Then
        Return True
      Else
        If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage)
        Return False
      End If
    End With
  End Function

#End Region

End Class
End Namespace
