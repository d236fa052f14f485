' Moves one team leave allowance row between the data layer and the screen fields, and submits the
' approval. RefreshControls, called from Configuration.Refresh, clears the fields on first use and
' takes TeamLeaveID from the spawn parameters. LoadScreenData then fetches the row into
' SCREENDATA.CacheItem, and each column is copied into Fields. Main_PreSave and Main_Save are the
' save steps; Main_Save calls the approve procedure and clears IsDirty when it succeeds. IsDirty
' tells Configuration.Refresh whether the controls must be reloaded.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings

Namespace TeamLeave_Approval.Editor

  Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Set False after each load and each successful save; while it is True, Configuration.Refresh
    ''' reloads the controls.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)

      _cfg = configuration
      IsDirty = False

    End Sub


    ''' <summary>
    ''' With a TeamLeaveID, the fetch must succeed and return exactly one row, or a
    ''' ScreenDataException with different flags is thrown, which Configuration turns into an abort;
    ''' without an ID the cache is cleared.
    ''' </summary>
    Private Sub LoadScreenData()

      With _cfg.Fields

        If .TeamLeaveID IsNot Nothing Then
          Dim ci As CacheItem = RENNONOR.DataLayer.TeamLeaveAllowance.Get(, .TeamLeaveID)
          If Not ci.Success Then Throw New ScreenDataException(ci, False, False)
          If Not ci.IsSingleRow Then Throw New ScreenDataException(ci, True, False)
          SCREENDATA.CacheItem = ci
        Else
          SCREENDATA.CacheItem = Nothing
        End If

      End With

    End Sub


    Public Sub RefreshControls()

      With _cfg.Fields

        ' Events stay suppressed while values are written, so change handlers do not fire during
        ' loading.
        WFSV.IsSuppressEvents = True

        ' Only on the first load are the fields cleared and the ID taken from the spawn
        ' parameters; later refreshes keep the current TeamLeaveID.
        If Not _cfg.IsInitialised Then

          'Set up the Map from the SpawnParameters or Initialisation default values
          .TeamLeaveID = Nothing
          .TeamMemberUserDisplayName = Nothing
          .TrafficLightID = Nothing

          .ApprovedLeaveDaysTextBox.Value = Nothing
          .ApprovedLeaveToDateDaysTextBox.Value = Nothing
          .ApprovedSickDaysTextBox.Value = Nothing
          .LeaveAllowanceTextBox.Value = Nothing
          .LeaveTypeNameTextBox.Value = Nothing
          .LeaveYearTextBox.Value = Nothing
          .RemainingLeaveAllowanceTextBox.Value = Nothing
          .RemainingLeaveToDateAllowanceTextBox.Value = Nothing
          .RemainingSickLeaveAllowanceTextBox.Value = Nothing
          .SickLeaveAllowanceTextBox.Value = Nothing
          .TeamHolidayAllowanceTextBox.Value = Nothing
          .TeamLeaveTextTextBox.Value = Nothing
          .TotalLeaveAllowanceTextBox.Value = Nothing
          .TotalLeaveToDateAllowanceTextBox.Value = Nothing
          .WarningTextTextBox.Value = Nothing
          .WorkingDayCountTextBox.Value = Nothing


          .TeamLeaveID = _cfg.SpawnParameters.TeamLeaveID

        End If

        LoadScreenData()

        ' Events are switched back on before leaving early, because the normal reset below is
        ' skipped.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' Every read is guarded by TeamLeaveID, because without an ID the cache is Nothing and the
        ' controls keep their current values; numeric columns are read as nullable integers.
        If .TeamLeaveID IsNot Nothing Then .TeamMemberUserDisplayName = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TeamLeaveAllowance.Fields.TEAMMEMBERUSERDISPLAYNAME, True)
        If .TeamLeaveID IsNot Nothing Then .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TeamLeaveAllowance.Fields.TRAFFICLIGHTID, True)

        If .TeamLeaveID IsNot Nothing Then .ApprovedLeaveDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TeamLeaveAllowance.Fields.APPROVEDLEAVEDAYS, True)
        If .TeamLeaveID IsNot Nothing Then .ApprovedLeaveToDateDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TeamLeaveAllowance.Fields.APPROVEDLEAVETODATEDAYS, True)
        If .TeamLeaveID IsNot Nothing Then .ApprovedSickDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TeamLeaveAllowance.Fields.APPROVEDSICKDAYS, True)
        If .TeamLeaveID IsNot Nothing Then .LeaveAllowanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TeamLeaveAllowance.Fields.LEAVEALLOWANCE, True)
        If .TeamLeaveID IsNot Nothing Then .LeaveTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TeamLeaveAllowance.Fields.LEAVETYPENAME, True)
        If .TeamLeaveID IsNot Nothing Then .LeaveYearTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TeamLeaveAllowance.Fields.LEAVEYEAR, True)
        If .TeamLeaveID IsNot Nothing Then .RemainingLeaveAllowanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TeamLeaveAllowance.Fields.REMAININGLEAVEALLOWANCE, True)
        If .TeamLeaveID IsNot Nothing Then .RemainingLeaveToDateAllowanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TeamLeaveAllowance.Fields.REMAININGLEAVETODATEALLOWANCE, True)
        If .TeamLeaveID IsNot Nothing Then .RemainingSickLeaveAllowanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TeamLeaveAllowance.Fields.REMAININGSICKLEAVEALLOWANCE, True)
        If .TeamLeaveID IsNot Nothing Then .SickLeaveAllowanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TeamLeaveAllowance.Fields.SICKLEAVEALLOWANCE, True)
        If .TeamLeaveID IsNot Nothing Then .TeamHolidayAllowanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TeamLeaveAllowance.Fields.TEAMHOLIDAYALLOWANCE, True)
        If .TeamLeaveID IsNot Nothing Then .TeamLeaveTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TeamLeaveAllowance.Fields.TEAMLEAVETEXT, True)
        If .TeamLeaveID IsNot Nothing Then .TotalLeaveAllowanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TeamLeaveAllowance.Fields.TOTALLEAVEALLOWANCE, True)
        If .TeamLeaveID IsNot Nothing Then .TotalLeaveToDateAllowanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TeamLeaveAllowance.Fields.TOTALLEAVETODATEALLOWANCE, True)
        If .TeamLeaveID IsNot Nothing Then .WarningTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TeamLeaveAllowance.Fields.WARNINGTEXT, True)
        If .TeamLeaveID IsNot Nothing Then .WorkingDayCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TeamLeaveAllowance.Fields.WORKINGDAYCOUNT, True)

        WFSV.IsSuppressEvents = False

        'Screen control values are initialised
        IsDirty = False

      End With

    End Sub

    Public Sub SetControlInitialValues()

    End Sub


    ''' <summary>
    ''' Returns Nothing when no TeamLeaveID was loaded, since the display name is only read when
    ''' there is one.
    ''' </summary>
    Public Function GetScreenSubTitle() As String

      Return _cfg.Fields.TeamMemberUserDisplayName

    End Function

    ''' <summary>
    ''' Collected messages are shown together, one per line, and the check passes only when the list
    ''' is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      Dim F = _cfg.Fields
      Dim errMessage As New List(Of String)

      If errMessage.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errMessage), False)

      Return errMessage.Count = 0

    End Function

    Public Function Main_Save() As Boolean

      Dim F = _cfg.Fields

      ' The approval is sent for the current TeamLeaveID; on success the ID is replaced with the
      ' procedure's return value.
      Dim pr As ProcResult = RENNONOR.DataLayer.TeamLeave_Approve.Execute(F.TeamLeaveID, False)

      If pr.Success Then
        F.TeamLeaveID = pr.ReturnValue
        IsDirty = False
      Else
        ' Only failures that are not validation failures are logged, but the user sees the error
        ' message in every failure case.
        If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
        MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
      End If

      ' Copied whether or not the call succeeded.
      _cfg.HasRowVersionValidation = pr.HasRowVersionValidation

      Return pr.Success

    End Function

  End Class

End Namespace
