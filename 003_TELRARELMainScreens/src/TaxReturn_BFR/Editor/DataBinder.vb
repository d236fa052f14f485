' Moves data between the data layer and the editor's controls for one tax return's BFR answers.
' RefreshControls resets the fields on first initialisation, loads the return's row into the
' shared SCREENDATA cache, copies its values into Fields and fills both combo boxes from their own
' cached lists. Main_PreSave decides whether saving may go ahead, and Main_Save writes both
' selected answers back and adopts the returned ID. Load failures raise ScreenDataException, while
' save failures are shown to the user.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_BFR.Editor
  Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared by RefreshControls and by a successful Main_Save; a failed save leaves it as it was.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
      IsDirty = False

    End Sub

    ''' <summary>
    ''' Fills SCREENDATA.CacheItem for the current TaxReturnID, so the ID must be set before this
    ''' runs, and all later reads from the cache depend on it.
    ''' </summary>
    Private Sub LoadScreenData()

      With _cfg.Fields
        Select Case True
          Case .TaxReturnID.HasValue
            Dim screenCacheItem = RENNONOR.DataLayer.TaxReturn_BFR.Get(.TaxReturnID, Nothing)
            ' A failed query and a result that is not exactly one row both throw, with the second
            ' flag set only for the row-count case.
            If Not screenCacheItem.Success Then Throw New ScreenDataException(screenCacheItem, False, False)
            If Not screenCacheItem.IsSingleRow Then Throw New ScreenDataException(screenCacheItem, True, False)
            SCREENDATA.CacheItem = screenCacheItem

          Case Else
            ' Without an ID the cache is cleared, and every read from it below is guarded by
            ' TaxReturnID.HasValue.
            SCREENDATA.CacheItem = Nothing

        End Select
      End With

    End Sub

    Public Sub RefreshControls()

      With _cfg.Fields
        ' The Finally clears this flag on every exit, including exceptions and the early Exit Sub
        ' below.
        WFSV.IsSuppressEvents = True
        Try

        'Set Initial Values when initialising the Screen
        If Not _cfg.IsInitialised Then
          .ClientID = Nothing
          .FEIE_IsYes = False
          .HasProformaData = False
          .InclSpouse_IsNo = False
          .IsNotValidNationality = False
          .SpouseFEIE_IsYes = False
          .TaxReturnID = Nothing
          .TaxReturnStatusID_IsFinal = False
          .VersionNo = Nothing
          .BFRYNAnswerIDComboBox.SelectedValue = Nothing
          .SpouseBFRYNAnswerIDComboBox.SelectedValue = Nothing

          ' The reset runs first so that the spawn parameter's ID replaces the cleared one; when
          ' that ID is Nothing, LoadScreenData takes the empty-cache branch.
          .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

        End If

        'Load cache and screen data
        LoadScreenData()
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        'Load Screen Controls
        If .TaxReturnID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_BFR.Fields.CLIENTID, True)
        If .TaxReturnID.HasValue Then .FEIE_IsYes = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_BFR.Fields.FEIE_ISYES, True)
        If .TaxReturnID.HasValue Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_BFR.Fields.HASPROFORMADATA, True)
        If .TaxReturnID.HasValue Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_BFR.Fields.INCLSPOUSE_ISNO, True)
        If .TaxReturnID.HasValue Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_BFR.Fields.ISNOTVALIDNATIONALITY, True)
        If .TaxReturnID.HasValue Then .SpouseFEIE_IsYes = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_BFR.Fields.SPOUSEFEIE_ISYES, True)
        If .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_BFR.Fields.TAXRETURNSTATUSID_ISFINAL, True)
        If .TaxReturnID.HasValue Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_BFR.Fields.VERSIONNO, True)

        'Load the BFRYNAnswerID ComboBox
        SCREENDATA.BFRYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
        If Not SCREENDATA.BFRYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.BFRYNAnswerIDComboBox_CACHEITEM, False, False)
        .BFRYNAnswerIDComboBox.Initialize(SCREENDATA.BFRYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
        ' The selection is taken from the row only for an existing return, and only after
        ' Initialize has loaded the list of answers.
        If .TaxReturnID.HasValue Then .BFRYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_BFR.Fields.BFRYNANSWERID, True)

        'Load the SpouseBFRYNAnswerID ComboBox
        SCREENDATA.SpouseBFRYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
        If Not SCREENDATA.SpouseBFRYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SpouseBFRYNAnswerIDComboBox_CACHEITEM, False, False)
        .SpouseBFRYNAnswerIDComboBox.Initialize(SCREENDATA.SpouseBFRYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
        If .TaxReturnID.HasValue Then .SpouseBFRYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_BFR.Fields.SPOUSEBFRYNANSWERID, True)
        Finally
          WFSV.IsSuppressEvents = False
        End Try

      End With

      WFSV.IsSuppressEvents = False
      IsDirty = False

    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    ''' <summary>
    ''' The messages are shown in one dialog, one per line, and saving proceeds only when the list
    ''' is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields
        Dim validationMessages As New List(Of String)

        If validationMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationMessages), False)
        Return validationMessages.Count = 0

      End With
    End Function

    Public Function Main_Save() As Boolean
      With _cfg.Fields
        Dim ProcResult = RENNONOR.DataLayer.TaxReturn_BFR.Save(.TaxReturnID, _
                                                          .BFRYNAnswerIDComboBox.SelectedValue, _
                                                          .SpouseBFRYNAnswerIDComboBox.SelectedValue, _
                                                          Nothing, _
                                                          Nothing)
        If ProcResult.Success Then
          ' The returned value becomes the current ID, so a new return that has been saved once is
          ' loaded by ID on later refreshes.
          .TaxReturnID = ProcResult.ReturnValue
          IsDirty = False
        Else
          ' Only failures not caused by validation are logged, but every failure shows its user
          ' message.
          If ProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(ProcResult)
          MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage(Nothing, Nothing), False)
        End If
        ' Recorded after success and failure alike.
        _cfg.HasRowVersionValidation = ProcResult.HasRowVersionValidation
        Return ProcResult.Success
      End With
    End Function

  End Class
End Namespace
