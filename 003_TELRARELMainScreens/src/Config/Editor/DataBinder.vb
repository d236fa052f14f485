' Loads the single Config row into the editor's fields and sends the fields back on save.
' RefreshControls suppresses events while it works. On the first load it blanks every field and
' takes ConfigID from the spawn parameters, then reads the row and fills the controls from it.
' Main_PreSave gathers messages before saving. Main_Save passes the field values in the order the
' Save call lists them, keeps the returned ID and tells the configuration about row-version
' validation.
Option Explicit On

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Namespace Config.Editor
  ''' <summary>
  ''' Moves the one Config record between the data layer and the screen fields and sends saves.
  ''' </summary>
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared by the constructor, by each completed RefreshControls and by each successful save;
    ''' while it is True, Configuration.Refresh reloads the controls.
    ''' </summary>
    Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    ''' <summary>
    ''' The menu spawns this screen without a ConfigID, so the one Config row is read either way;
    ''' a read that does not return exactly one row throws.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        ' On the first load .ConfigID is the spawn value; after that it is the ID taken from the
        ' row that was read.
        Dim cacheItem As CacheItem = RENNONOR.DataLayer.Config.Get(.ConfigID)
        If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False)
        If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)
        ' The cached item is replaced only after both checks pass, so a failed read throws and
        ' leaves the earlier item in place.
        SCREENDATA.CacheItem = cacheItem
      End With
    End Sub

    Public Sub RefreshControls()
      With _cfg.Fields
        'suppress events during update
        WFSV.IsSuppressEvents = True

        ' Only the first load resets the fields. Later refreshes keep the current ID.
        If Not _cfg.IsInitialised Then
          .ConfigID = Nothing
          .PrevIsWebsiteOffline = Nothing
          .CurrentDateTimeDateTimePicker.Value = Nothing
          .EngagementLetterCCEmailAddressTextBox.Value = Nothing
          .ETOTaxReturnNotificationEmailAddressTextBox.Value = Nothing
          .EUSTTaxReturnNotificationEmailAddressTextBox.Value = Nothing
          .FFTaxReturnNotificationEmailAddressTextBox.Value = Nothing
          .IsWebsiteOfflineCheckBox.IsChecked = Nothing
          .TestEmailAddressTextBox.Value = Nothing
          .TrainingTaxReturnNotificationEmailAddressTextBox.Value = Nothing
          .ConfigID = _cfg.SpawnParameters.ConfigID
        End If

        'load screen data
        LoadScreenData()
        ' Events are turned back on before the early return, so the screen is not left with events
        ' muted.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Return
        End If

        'populate controls
        .ConfigID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Config.Fields.CONFIGID)
        ' Overwrites the spawn value with the stored key, so later refreshes and saves use the
        ' row's own ID.
        .CurrentDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.Config.Fields.CURRENTDATETIME)
        .EngagementLetterCCEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Config.Fields.ENGAGEMENTLETTERCCEMAILADDRESS)
        .ETOTaxReturnNotificationEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Config.Fields.ETOTAXRETURNNOTIFICATIONEMAILADDRESS)
        .EUSTTaxReturnNotificationEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Config.Fields.EUSTTAXRETURNNOTIFICATIONEMAILADDRESS)
        .FFTaxReturnNotificationEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Config.Fields.FFTAXRETURNNOTIFICATIONEMAILADDRESS)
        ' The saved switch is kept apart, so the custom pre/post save can tell a change.
        .PrevIsWebsiteOffline = SCREENDATA.CacheItem.GetSingleValue(Of Boolean?)(Common.DAL.Silos.Config.Fields.ISWEBSITEOFFLINE)
        ' A Nothing in the stored flag shows as an unchecked box, while PrevIsWebsiteOffline keeps
        ' Nothing. For example, a stored Nothing gives Prev = Nothing and the check box False.
        .IsWebsiteOfflineCheckBox.IsChecked = .PrevIsWebsiteOffline.GetValueOrDefault
        .TestEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Config.Fields.TESTEMAILADDRESS)
        .TrainingTaxReturnNotificationEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Config.Fields.TRAININGTAXRETURNNOTIFICATIONEMAILADDRESS)

        'screen refresh complete
        WFSV.IsSuppressEvents = False
        IsDirty = False
      End With
    End Sub

    ''' <summary>
    ''' Called by ShowScreen after the first Refresh; it sets nothing.
    ''' </summary>
    Public Sub SetControlInitialValues()
    End Sub

    Public Function GetScreenSubTitle() As String
      ' The subtitle is the application's display name, not a value from the record.
      Return RENNONOR.AppDisplayName
    End Function

    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim errMessages As New List(Of String)

        ' All messages go into one box, one message to a line, joined with CR LF.
        If errMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(Chr(13) & Chr(10), errMessages))

        'save fail if error messages exist
        Return errMessages.Count = 0
      End With
    End Function

    Public Function Main_Save() As Boolean
      With _cfg.Fields
        Dim result As ProcResult =
          RENNONOR.DataLayer.Config.Save(
            .ConfigID,
            .CurrentDateTimeDateTimePicker.Value,
            .EngagementLetterCCEmailAddressTextBox.Value,
            .ETOTaxReturnNotificationEmailAddressTextBox.Value,
            .EUSTTaxReturnNotificationEmailAddressTextBox.Value,
            .FFTaxReturnNotificationEmailAddressTextBox.Value,
            .IsWebsiteOfflineCheckBox.IsChecked,
            .TestEmailAddressTextBox.Value,
            .TrainingTaxReturnNotificationEmailAddressTextBox.Value)

        If result.Success Then
          ' Keeps the key the save returns, so a later save or refresh works on that row.
          .ConfigID = result.ReturnValue
          IsDirty = False
        Else
          ' Only failures that are not validation failures are logged; the user sees the error
          ' message in both cases.
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage())
        End If
        ' Set after both successful and failed saves, so the configuration always holds the last
        ' save's row-version outcome.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation

        Return result.Success
      End With
    End Function

  End Class
End Namespace
