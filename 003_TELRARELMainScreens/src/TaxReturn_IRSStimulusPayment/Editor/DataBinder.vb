' Moves one tax return's stimulus-payment answers between the data layer and the screen controls
' held in the configuration's Fields. RefreshControls blanks the fields on first load, calls
' LoadScreenData to cache the return's row in SCREENDATA.CacheItem, then fills each yes/no combo
' from a freshly fetched YNAnswer list and copies row values into the controls while WFSV events
' are suppressed. Before a save, Main_PreSave checks the three amount boxes against their
' minimums. Main_Save then writes every value and keeps the returned TaxReturnID. IsDirty is
' cleared after a completed refresh and after a successful save.
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers


Namespace TaxReturn_IRSStimulusPayment.Editor

  Public Class DataBinder


    ''' <summary>
    ''' Shared screen state: Fields holds the controls and key values, and the flags IsInitialised,
    ''' IsAbortAndClose and HasRowVersionValidation steer or record this class's work.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Private _IsDirty As Boolean
    ''' <summary>
    ''' This class only ever sets this to False, after a completed refresh or a successful save.
    ''' </summary>
    Public Property IsDirty As Boolean
      Get
        Return _IsDirty
      End Get
      Set(value As Boolean)
        _IsDirty = value
      End Set
    End Property

    Public Sub New(configuration As Configuration)
      Me.IsDirty = False
      _cfg = configuration
      Me.IsDirty = False
    End Sub

    ''' <summary>
    ''' A failed fetch throws, and so does a result that is not exactly one row (the second form
    ''' passes True). So whenever TaxReturnID is set, CacheItem holds a single row that
    ''' RefreshControls can read with GetSingleValue. With no TaxReturnID the cache is cleared
    ''' instead.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If .TaxReturnID IsNot Nothing Then
          Dim cacheItem = RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.Get(.TaxReturnID, Nothing)
          If Not cacheItem.Success Then
            Throw New Structures.ScreenDataException(cacheItem)
          ElseIf Not cacheItem.IsSingleRow Then
            Throw New Structures.ScreenDataException(cacheItem, True)
          End If
          SCREENDATA.CacheItem = cacheItem
        Else
          ' No data yet
          SCREENDATA.CacheItem = Nothing

        End If
      End With
    End Sub


    Public Sub RefreshControls()
      With _cfg.Fields
        ' Events are suppressed so that setting Value and SelectedValue below does not fire change
        ' handlers mid-load. The Finally turns them back on even when a ScreenDataException
        ' escapes.
        WFSV.IsSuppressEvents = True
        Try

        ' On first load every key field and control is blanked, and TaxReturnID is then taken from
        ' SpawnParameters. Later refreshes keep the current TaxReturnID, so a record saved for the
        ' first time is reloaded by its new ID.
        If Not _cfg.IsInitialised Then
          ' *Populate with Soft-Inits
          .ClientID = Nothing
          .IsNotValidNationality = False

          .TaxReturnID = Nothing          ' Reset in case of a REFRESH
          .TaxReturnStatusID_IsFinal = False
          .TaxYear = Nothing

          .IRSNotice1444YNAnswerIDComboBox.SelectedValue = Nothing
          .IRSStimulus2ndPaymentAmtTextBox.Value = Nothing
          .IRSStimulus2ndPaymentYNAnswerIDComboBox.SelectedValue = Nothing
          .IRSStimulus3rdPaymentAmtTextBox.Value = Nothing
          .IRSStimulus3rdPaymentYNAnswerIDComboBox.SelectedValue = Nothing
          .IRSStimulusPaymentAmtTextBox.Value = Nothing
          .IRSStimulusPaymentYNAnswerIDComboBox.SelectedValue = Nothing
          ' Assigned last, after the reset above. If the spawn carries no ID, it stays Nothing and
          ' the screen opens empty as a new record.
          .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

        End If

        LoadScreenData()

        ' Leaves early without reading the cache. IsDirty is not cleared on this path, because the
        ' Return skips the last line while the Finally still runs.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Return
        End If

        ' Every read from CacheItem is guarded by this check, because CacheItem is Nothing for a
        ' new record. In that case the controls keep their blanked values.
        If .TaxReturnID IsNot Nothing Then
          .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.CLIENTID, True)
        End If
        If .TaxReturnID IsNot Nothing Then
          .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.ISNOTVALIDNATIONALITY, True)
        End If
        If .TaxReturnID IsNot Nothing Then
          .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.TAXRETURNSTATUSID_ISFINAL, True)
        End If
        If .TaxReturnID IsNot Nothing Then
          .TaxYear = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.TAXYEAR, True)
        End If

        ' Each combo gets its own YNAnswer fetch with identical arguments, stored in its own
        ' SCREENDATA slot. A failed fetch throws before the combo is initialised. The selection is
        ' set only after Initialize has loaded the list with YNANSWERID and YNANSWERNAME.
        SCREENDATA.IRSNotice1444YNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
        If Not SCREENDATA.IRSNotice1444YNAnswerIDComboBox_CACHEITEM.Success Then
          Throw New Structures.ScreenDataException(SCREENDATA.IRSNotice1444YNAnswerIDComboBox_CACHEITEM)
        End If
        .IRSNotice1444YNAnswerIDComboBox.Initialize(SCREENDATA.IRSNotice1444YNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
        If .TaxReturnID IsNot Nothing Then
          .IRSNotice1444YNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSNOTICE1444YNANSWERID, True)
        End If
        If .TaxReturnID IsNot Nothing Then
          .IRSStimulus2ndPaymentAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSSTIMULUS2NDPAYMENTAMT, True)
        End If
        SCREENDATA.IRSStimulus2ndPaymentYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
        If Not SCREENDATA.IRSStimulus2ndPaymentYNAnswerIDComboBox_CACHEITEM.Success Then
          Throw New Structures.ScreenDataException(SCREENDATA.IRSStimulus2ndPaymentYNAnswerIDComboBox_CACHEITEM)
        End If
        .IRSStimulus2ndPaymentYNAnswerIDComboBox.Initialize(SCREENDATA.IRSStimulus2ndPaymentYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
        If .TaxReturnID IsNot Nothing Then
          .IRSStimulus2ndPaymentYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSSTIMULUS2NDPAYMENTYNANSWERID, True)
        End If
        If .TaxReturnID IsNot Nothing Then
          .IRSStimulus3rdPaymentAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSSTIMULUS3RDPAYMENTAMT, True)
        End If
        SCREENDATA.IRSStimulus3rdPaymentYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
        If Not SCREENDATA.IRSStimulus3rdPaymentYNAnswerIDComboBox_CACHEITEM.Success Then
          Throw New Structures.ScreenDataException(SCREENDATA.IRSStimulus3rdPaymentYNAnswerIDComboBox_CACHEITEM)
        End If
        .IRSStimulus3rdPaymentYNAnswerIDComboBox.Initialize(SCREENDATA.IRSStimulus3rdPaymentYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
        If .TaxReturnID IsNot Nothing Then
          .IRSStimulus3rdPaymentYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSSTIMULUS3RDPAYMENTYNANSWERID, True)
        End If
        If .TaxReturnID IsNot Nothing Then
          .IRSStimulusPaymentAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSSTIMULUSPAYMENTAMT, True)
        End If
        SCREENDATA.IRSStimulusPaymentYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
        If Not SCREENDATA.IRSStimulusPaymentYNAnswerIDComboBox_CACHEITEM.Success Then
          Throw New Structures.ScreenDataException(SCREENDATA.IRSStimulusPaymentYNAnswerIDComboBox_CACHEITEM)
        End If
        .IRSStimulusPaymentYNAnswerIDComboBox.Initialize(SCREENDATA.IRSStimulusPaymentYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNANSWERID, DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
        If .TaxReturnID IsNot Nothing Then
          .IRSStimulusPaymentYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSSTIMULUSPAYMENTYNANSWERID, True)
        End If


        Finally
          WFSV.IsSuppressEvents = False
        End Try
        ' Runs only on the normal path, after events are re-enabled. The values just loaded
        ' therefore count as unchanged.
        Me.IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()


    End Sub


    ''' <summary>
    ''' A blank amount passes; only a non-empty value below its box's MinValue adds a message. For
    ''' example, a MinValue of 0 and a value of -5 adds "* Amount is less than the minimum value
    ''' (0)". All three boxes use the same wording, and every message is shown in one box joined by
    ''' CRLF. The result is True only when no message was added, so the caller should skip Main_Save
    ''' on False.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields

        Dim errMsgs As New List(Of String)
        If .IRSStimulus2ndPaymentAmtTextBox.Value IsNot Nothing AndAlso .IRSStimulus2ndPaymentAmtTextBox.Value < .IRSStimulus2ndPaymentAmtTextBox.MinValue Then
          errMsgs.Add($"* Amount is less than the minimum value ({ .IRSStimulus2ndPaymentAmtTextBox.MinValue})")
        End If
        If .IRSStimulus3rdPaymentAmtTextBox.Value IsNot Nothing AndAlso .IRSStimulus3rdPaymentAmtTextBox.Value < .IRSStimulus3rdPaymentAmtTextBox.MinValue Then
          errMsgs.Add($"* Amount is less than the minimum value ({ .IRSStimulus3rdPaymentAmtTextBox.MinValue})")
        End If
        If .IRSStimulusPaymentAmtTextBox.Value IsNot Nothing AndAlso .IRSStimulusPaymentAmtTextBox.Value < .IRSStimulusPaymentAmtTextBox.MinValue Then
          errMsgs.Add($"* Amount is less than the minimum value ({ .IRSStimulusPaymentAmtTextBox.MinValue})")
        End If
        If errMsgs.Count > 0 Then
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(ControlChars.CrLf, errMsgs))
        End If

        Return errMsgs.Count = 0

      End With
    End Function


    Public Function Main_Save() As Boolean

      With _cfg.Fields

        ' TaxReturnID is Nothing for a new record. The values go in the order first, second and
        ' third payment (answer then amount), then the notice answer, with the last two arguments
        ' left as Nothing. The order must match Save's parameters, not the order used in
        ' RefreshControls.
        Dim saveResult = RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.Save(.TaxReturnID, .IRSStimulusPaymentYNAnswerIDComboBox.SelectedValue, .IRSStimulusPaymentAmtTextBox.Value, .IRSStimulus2ndPaymentYNAnswerIDComboBox.SelectedValue, .IRSStimulus2ndPaymentAmtTextBox.Value, .IRSStimulus3rdPaymentYNAnswerIDComboBox.SelectedValue, .IRSStimulus3rdPaymentAmtTextBox.Value, .IRSNotice1444YNAnswerIDComboBox.SelectedValue, Nothing, Nothing)

        If saveResult.Success Then
          ' The ID returned by the data layer replaces the current one, so a first save of a new
          ' record gives later saves and refreshes a row to target.
          .TaxReturnID = saveResult.ReturnValue
          Me.IsDirty = False
        Else
          ' Only failures that are not validation failures are logged. Every failure, validation
          ' or not, is shown to the user.
          If saveResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(saveResult)
          End If
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(saveResult.UserErrorMessage())
        End If

        ' Copied after both success and failure, so the configuration always reflects the latest
        ' save attempt.
        _cfg.HasRowVersionValidation = saveResult.HasRowVersionValidation

        Return saveResult.Success


      End With
    End Function

  End Class

End Namespace
