' Moves engagement letter data between the data layer and the editor's field controls, which it
' reaches through the Fields of the Configuration shared with the rest of the screen.
' RefreshControls resets the fields on first use and calls LoadScreenData to put the letter's
' cache item in SCREENDATA. It then copies that row into the fields and fills the currency combo
' box. Main_Save sends the chosen currency back to the data layer and keeps the returned ID.
' IsDirty is cleared after a refresh and after a successful save.
Imports TELRAREL.Common
Imports RalnoRo.WinForms

Namespace EngagementLetter.Editor

  Public Class DataBinder

    ''' <summary>
    ''' Shared with Fields and the screen: this class reads its IsInitialised, SpawnParameters and
    ''' IsAbortAndClose flags and sets HasRowVersionValidation.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      Me._cfg = configuration
      Me.IsDirty = False

    End Sub

    ''' <summary>
    ''' A failed fetch throws, and so does a result that is not exactly one row (the second argument
    ''' is True). With no ID, the cache item is cleared so that later reads are skipped.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields

        If .EngagementLetterID.HasValue Then
          Dim item As DAL.Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.EngagementLetter.Get(.EngagementLetterID)
          If Not item.Success Then
            Throw New Common.Structures.ScreenDataException(item)
          ElseIf Not item.IsSingleRow Then
            Throw New Common.Structures.ScreenDataException(item, True)
          End If
          SCREENDATA.CacheItem = item
        Else
          SCREENDATA.CacheItem = Nothing
        End If

      End With
    End Sub


    Public Sub RefreshControls()
      With _cfg.Fields

        ' Stops programmatic value changes below from raising control events. The early exit
        ' re-enables them as well as the normal end.
        Settings.WFSV.IsSuppressEvents = True

        If Not _cfg.IsInitialised Then
          .ClientID = Nothing
          .EngagementLetterID = Nothing
          .EngagementLetterName = Nothing
          .PrevCurrencyID = Nothing
          .CalendarYearTextBox.Value = Nothing
          .ClientNameTextBox.Value = Nothing
          .CurrencyIDComboBox.SelectedValue = Nothing

          ' The ID comes from the spawn parameters only before initialisation, so later refreshes
          ' keep an ID assigned by Main_Save.
          .EngagementLetterID = _cfg.SpawnParameters.EngagementLetterID
        End If

        LoadScreenData()

        If _cfg.IsAbortAndClose Then
          Settings.WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' Each read is guarded by the ID, because CacheItem is Nothing when no letter is loaded.
        If .EngagementLetterID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.EngagementLetter.Fields.CLIENTID)
        If .EngagementLetterID.HasValue Then .EngagementLetterName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.EngagementLetter.Fields.ENGAGEMENTLETTERNAME)
        If .EngagementLetterID.HasValue Then .PrevCurrencyID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.EngagementLetter.Fields.CURRENCYID)
        If .EngagementLetterID.HasValue Then .CalendarYearTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.EngagementLetter.Fields.CALENDARYEAR)
        If .EngagementLetterID.HasValue Then .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.EngagementLetter.Fields.CLIENTNAME)

        SCREENDATA.CurrencyIDComboBox_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.Currency.Get()
        If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then
          Throw New Common.Structures.ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM)
        End If
        ' The list must be bound, with CURRENCYID as the value and CURRENCYCODE as the text,
        ' before the stored currency is selected on the following step.
        .CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Currency.Fields.CURRENCYID, Common.DAL.Silos.Currency.Fields.CURRENCYCODE)

        If .EngagementLetterID.HasValue Then .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.EngagementLetter.Fields.CURRENCYID)

        Settings.WFSV.IsSuppressEvents = False

        Me.IsDirty = False

      End With
    End Sub


    Public Sub SetControlInitialValues()
      With _cfg.Fields

      End With
    End Sub

    Public Function GetScreenSubTitle() As String
      With _cfg.Fields
        Return .EngagementLetterName
      End With
    End Function

    Public Function Main_PreSave() As Boolean
      With _cfg.Fields

        Dim err As New List(Of String)

        If err.Count > 0 Then
          Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, err))
        End If

        Return (err.Count = 0)
      End With
    End Function


    Public Function Main_Save() As Boolean

      With _cfg.Fields

        ' With no ID, Nothing is passed. On success, ReturnValue becomes the letter's ID.
        Dim result As DAL.Framework.ProcResult = Common.Helpers.RENNONOR.DataLayer.EngagementLetter.Save(.CurrencyIDComboBox.SelectedValue, .EngagementLetterID)

        If result.Success Then
          .EngagementLetterID = result.ReturnValue
          Me.IsDirty = False
        Else
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
        End If

        ' Copied whether or not the save succeeded.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation

        Return result.Success
      End With
    End Function

  End Class

End Namespace
