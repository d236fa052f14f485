' Moves project quality data between the data layer and the editor's fields. RefreshControls
' resets every field on the first load and fetches the record named by ProjectQualityID into
' SCREENDATA.CacheItem. It then fetches the rating list once per rating combo box and copies the
' record's values into the controls, with events suppressed throughout. Main_Save sends the notes,
' the three rating selections and the ID to the save procedure, then keeps the returned value as
' the ID. IsDirty is cleared after each successful load or save, and Configuration.Refresh reads
' it to decide whether to reload.
Option Explicit On

Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Namespace ProjectQuality.Editor
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared here after loads and successful saves; Configuration.Refresh reloads the controls
    ''' whenever it is True.
    ''' </summary>
    Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    ''' <summary>
    ''' With an ID, the fetch must succeed and return exactly one row, or a ScreenDataException is
    ''' thrown; the second constructor argument differs between the two cases. Without an ID, the
    ''' cached record is cleared.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If .ProjectQualityID.HasValue Then
          Dim cacheItem As CacheItem = RENNONOR.DataLayer.ProjectQuality.Get(.ProjectQualityID)
          If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False)
          If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)
          SCREENDATA.CacheItem = cacheItem
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

    Public Sub RefreshControls()
      With _cfg.Fields
        'suppress events during update
        WFSV.IsSuppressEvents = True
        Try

        ' All fields are cleared and the ID taken from the spawn parameters only before the first
        ' show. Later refreshes keep the current ID, which Main_Save may have replaced.
        If Not _cfg.IsInitialised Then
          .CanNotEditProjectQuality = False
          .IsProjectComplete = False
          .ProjectFullName = Nothing
          .ProjectQualityID = Nothing
          .AssessmentNotesTextBox.Value = Nothing
          .CommsQualityDescTextBox.Value = Nothing
          .CommsQualityRatingIDComboBox.SelectedValue = Nothing
          .CompletedDateTimeTextBox.Value = Nothing
          .CompletedUserDisplayNameTextBox.Value = Nothing
          .PaperQualityDescTextBox.Value = Nothing
          .PaperQualityRatingIDComboBox.SelectedValue = Nothing
          .ProjectComplexityNameTextBox.Value = Nothing
          .QualityTeamRoleNameTextBox.Value = Nothing
          .TeamMemberUserDisplayNameTextBox.Value = Nothing
          .TeamRoleNameTextBox.Value = Nothing
          .WorkQualityDescTextBox.Value = Nothing
          .WorkQualityRatingIDComboBox.SelectedValue = Nothing
          .ProjectQualityID = _cfg.SpawnParameters.ProjectQualityID
        End If

        'load screen data
        LoadScreenData()
        ' When the configuration is already in abort-and-close state, the method returns here and
        ' leaves the controls unpopulated.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Return
        End If

        'populate controls
        If .ProjectQualityID IsNot Nothing Then .CanNotEditProjectQuality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ProjectQuality.Fields.CANNOTEDITPROJECTQUALITY)
        If .ProjectQualityID IsNot Nothing Then .IsProjectComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ProjectQuality.Fields.ISPROJECTCOMPLETE)
        If .ProjectQualityID IsNot Nothing Then .ProjectFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ProjectQuality.Fields.PROJECTFULLNAME)
        If .ProjectQualityID IsNot Nothing Then .AssessmentNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ProjectQuality.Fields.ASSESSMENTNOTES)
        If .ProjectQualityID IsNot Nothing Then .CommsQualityDescTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ProjectQuality.Fields.COMMSQUALITYDESC)
        ' Each rating combo box gets its own QualityRating fetch and cache item, and a failed
        ' fetch throws before that combo box is bound. The list is bound before the record's
        ' rating ID is assigned to SelectedValue.
        SCREENDATA.CommsQualityRatingIDComboBox_CACHEITEM = RENNONOR.DataLayer.QualityRating.Get()
        If Not SCREENDATA.CommsQualityRatingIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CommsQualityRatingIDComboBox_CACHEITEM, False)
        .CommsQualityRatingIDComboBox.Initialize(SCREENDATA.CommsQualityRatingIDComboBox_CACHEITEM.Data, QualityRating.Fields.QUALITYRATINGID, QualityRating.Fields.RATING)
        If .ProjectQualityID IsNot Nothing Then .CommsQualityRatingIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ProjectQuality.Fields.COMMSQUALITYRATINGID)
        If .ProjectQualityID IsNot Nothing Then .CompletedDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.ProjectQuality.Fields.COMPLETEDDATETIME)
        If .ProjectQualityID IsNot Nothing Then .CompletedUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ProjectQuality.Fields.COMPLETEDUSERDISPLAYNAME)
        If .ProjectQualityID IsNot Nothing Then .PaperQualityDescTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ProjectQuality.Fields.PAPERQUALITYDESC)
        SCREENDATA.PaperQualityRatingIDComboBox_CACHEITEM = RENNONOR.DataLayer.QualityRating.Get()
        If Not SCREENDATA.PaperQualityRatingIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.PaperQualityRatingIDComboBox_CACHEITEM, False)
        .PaperQualityRatingIDComboBox.Initialize(SCREENDATA.PaperQualityRatingIDComboBox_CACHEITEM.Data, QualityRating.Fields.QUALITYRATINGID, QualityRating.Fields.RATING)
        If .ProjectQualityID IsNot Nothing Then .PaperQualityRatingIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ProjectQuality.Fields.PAPERQUALITYRATINGID)
        If .ProjectQualityID IsNot Nothing Then .ProjectComplexityNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ProjectQuality.Fields.PROJECTCOMPLEXITYNAME)
        If .ProjectQualityID IsNot Nothing Then .QualityTeamRoleNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ProjectQuality.Fields.QUALITYTEAMROLENAME)
        If .ProjectQualityID IsNot Nothing Then .TeamMemberUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ProjectQuality.Fields.TEAMMEMBERUSERDISPLAYNAME)
        If .ProjectQualityID IsNot Nothing Then .TeamRoleNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ProjectQuality.Fields.TEAMROLENAME)
        If .ProjectQualityID IsNot Nothing Then .WorkQualityDescTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ProjectQuality.Fields.WORKQUALITYDESC)
        SCREENDATA.WorkQualityRatingIDComboBox_CACHEITEM = RENNONOR.DataLayer.QualityRating.Get()
        If Not SCREENDATA.WorkQualityRatingIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.WorkQualityRatingIDComboBox_CACHEITEM, False)
        .WorkQualityRatingIDComboBox.Initialize(SCREENDATA.WorkQualityRatingIDComboBox_CACHEITEM.Data, QualityRating.Fields.QUALITYRATINGID, QualityRating.Fields.RATING)
        If .ProjectQualityID IsNot Nothing Then .WorkQualityRatingIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ProjectQuality.Fields.WORKQUALITYRATINGID)

        Finally
          'screen refresh complete
          WFSV.IsSuppressEvents = False
        End Try
        ' Reached only when nothing was thrown. A failed load, or the early abort return, leaves
        ' IsDirty unchanged.
        IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' The project name loaded by RefreshControls; it stays Nothing when no ID was present.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
      Return _cfg.Fields.ProjectFullName
    End Function

    ''' <summary>
    ''' Collects validation messages and shows them in one message box, separated by CR LF. The save
    ''' may go ahead only when there are no messages.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim errMessages As New List(Of String)

        If errMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(Chr(13) & Chr(10), errMessages))

        'save fail if error messages exist
        Return errMessages.Count = 0
      End With
    End Function

    Public Function Main_Save() As Boolean
      With _cfg.Fields
        Dim result As ProcResult =
          RENNONOR.DataLayer.ProjectQuality.Save(
            .AssessmentNotesTextBox.Value,
            .CommsQualityRatingIDComboBox.SelectedValue,
            .PaperQualityRatingIDComboBox.SelectedValue,
            .ProjectQualityID,
            .WorkQualityRatingIDComboBox.SelectedValue)

        If result.Success Then
          ' On success, the returned value becomes the ID, so later loads fetch the saved record.
          .ProjectQualityID = result.ReturnValue
          IsDirty = False
        Else
          ' Only non-validation failures are logged, but every failure shows its user message.
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage())
        End If
        ' The row-version validation flag is copied whether the save succeeded or failed.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation

        Return result.Success
      End With
    End Function

  End Class
End Namespace
