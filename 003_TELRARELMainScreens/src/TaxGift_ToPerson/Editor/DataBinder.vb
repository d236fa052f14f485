Imports TELRAREL.Common.DAL.Silos.TaxGift.Fields
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Main.Screens.TaxGift_ToPerson.Editor
Imports TELRAREL.Main.ScreensGlobal.TaxGift_ToPerson
Imports RalnoRo.WinForms.Settings

Namespace TaxGift_ToPerson.Editor
''' <summary>
''' This binds one TaxGift row and its lookup lists to the controls in _cfg.Fields, and tracks
''' unsaved edits in IsDirty.
''' </summary>
Public Class DataBinder

  Private ReadOnly _cfg As Configuration
  Public Property IsDirty As Boolean = False

  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration
    _IsDirty = False
  End Sub

  ''' Load the screen data for a new record or its related record(s). Sets CACHEITEM and leaves the recordset pointing to the first (only) row
  Private Sub LoadScreenData()
    With _cfg.Fields
      If .TaxGiftID.HasValue Then
        Dim taxGiftItem As CacheItem = RENNONOR.DataLayer.TaxGift.Get(.TaxGiftID)
        If Not taxGiftItem.Success Then Throw New ScreenDataException(taxGiftItem, False, False)
        ' Zero rows or several rows for one ID is treated as an error rather than picking a row.
        If Not taxGiftItem.IsSingleRow Then Throw New ScreenDataException(taxGiftItem, True)
        SCREENDATA.CacheItem = taxGiftItem
      Else
        ' No ID means a new record, so there is no cached row and every per-record read below is
        ' skipped.
        SCREENDATA.CacheItem = Nothing
      End If
    End With
  End Sub

  ' ___________________________________________________________________________________________________________________
  '''Load the screen AND return the screen to the pre-saved state, i.e. Undo
  Public Sub RefreshControls()
    ' NOTE: ViewModel is pre-loaded by the caller in order to find which related data needs to be set up
    With _cfg.Fields
      ' Events stay suppressed while values are loaded so that setting controls is not taken as a
      ' user edit; every exit below must turn suppression off again.
      WFSV.IsSuppressEvents = True
      Try

      ' -----------------------------------------------------------------------------------------------------------------
      ' Reset or Set screen values to the initial values, i.e. from before any data is loaded.
      If Not _cfg.IsInitialised Then
        ' Fields are cleared only on the first load. An Undo refresh keeps TaxGiftID, so the same
        ' record is loaded again.
        .GiftFullName = Nothing
        .TaxGiftID = Nothing
        .TaxReturnID = Nothing

        .CurrencyIDComboBox.SelectedValue = Nothing
        .GiftAmtTextBox.Value = Nothing
        .GiftDateDatePicker.Value = Nothing
        .GiftDescTextBox.Value = Nothing
        .GiftReasonTextTextBox.Value = Nothing
        .GiftToFromTextTextBox.Value = Nothing
        .OtherRelationshipTextTextBox.Value = Nothing
        .TaxRelationshipIDComboBox.SelectedValue = Nothing
        .TSJTypeIDComboBox.SelectedValue = Nothing
        .InclSpouse_IsNo = False
        .TaxRelationshipID_IsOther = False
        .TaxReturnStatusID_IsFinal = False

        .VersionNo = Nothing

        'added from spawn init
        .TaxGiftID = _cfg.SpawnParameters.TaxGiftID
      End If

      ' -----------------------------------------------------------------------------------------------------------------
      ' Load this screen. LoadScreenData will Throw an exception on error
      LoadScreenData()

      ' AbortAndClose will have already have displayed its own message to the user
      If _cfg.IsAbortAndClose Then
        ' This early return skips the reset at the end, so suppression has to be cleared here as
        ' well.
        WFSV.IsSuppressEvents = False
        Return
      End If

      ' -----------------------------------------------------------------------------------------------------------------
      ' *** GET/REFRESH DATA FROM VIEWMODEL/SCREEN DATA (NB: ViewModel is already populated as pre-process by the caller in order to find related data
      If .TaxGiftID.HasValue Then .GiftFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(GIFTFULLNAME)
      If .TaxGiftID.HasValue Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TAXRETURNID)

      ' -----------------------------------------------------------------------------------------------------------------
      ' *** Pre-populate some scalar fields (if not already set above)
      If Not .TaxGiftID.HasValue AndAlso Not _cfg.IsInitialised Then
        ' The spawn's TaxReturnID is used only for a new gift on first load; a saved gift takes it
        ' from its own row.
        .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
      End If

      ' -----------------------------------------------------------------------------------------------------------------
      ' Currency (unrestricted list)
      SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, )
      If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM,)
      ' The list must be filled before SelectedValue is set, otherwise the stored ID has no
      ' matching item to select.
      .CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Currency.Fields.CURRENCYID, Common.DAL.Silos.Currency.Fields.CURRENCYCODE)
      If .TaxGiftID.HasValue Then .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(CURRENCYID)

      ' Gift Amt
      If .TaxGiftID.HasValue Then .GiftAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(GIFTAMT)

      ' Gift Date (Converted to user/screen time zone, Nullable)
      If .TaxGiftID.HasValue Then .GiftDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(GIFTDATE)

      ' Gift Description
      If .TaxGiftID.HasValue Then .GiftDescTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GIFTDESC)

      ' Gift Reason Text
      If .TaxGiftID.HasValue Then .GiftReasonTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GIFTREASONTEXT)

      ' Gift To / From Text
      If .TaxGiftID.HasValue Then .GiftToFromTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GIFTTOFROMTEXT)

      ' Other Relationship Text
      If .TaxGiftID.HasValue Then .OtherRelationshipTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(OTHERRELATIONSHIPTEXT)

      ' Tax Relationship (unrestricted list)
      SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxRelationship.Get(Nothing, )
      If Not SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM,)
      .TaxRelationshipIDComboBox.Initialize(SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM.Data, TaxRelationship.Fields.TAXRELATIONSHIPID, TaxRelationship.Fields.TAXRELATIONSHIPNAME)
      If .TaxGiftID.HasValue Then .TaxRelationshipIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TAXRELATIONSHIPID)

      ' TSJ Type (unrestricted list)
      SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(Nothing, )
      If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM,)
      .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, TSJType.Fields.TSJTYPEID, TSJType.Fields.TSJTYPENAME)
      If .TaxGiftID.HasValue Then .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TSJTYPEID)

      ' -----------------------------------------------------------------------------------------------------------------
      ' 2   *** Assign other READONLY flags for VB/form-level logic

      ' Incl Spouse? (Read-only, from Tax Return Level) VB/form logic
      If .TaxGiftID.HasValue Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(INCLSPOUSE_ISNO)
      ' A new gift has no row of its own yet, so the read-only flags come from the parent tax
      ' return. With neither ID set, the flags keep their reset or earlier values.
      If Not .TaxGiftID.HasValue AndAlso .TaxReturnID.HasValue Then .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.INCLSPOUSE_ISNO)

      ' Tax Relationship Is Other (Is Other?) VB/form logic
      If .TaxGiftID.HasValue Then .TaxRelationshipID_IsOther = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TAXRELATIONSHIPID_ISOTHER)
      ' For a new gift, the "other" flag is looked up from the relationship currently selected.
      ' With no selection, the flag keeps its earlier value.
      If Not .TaxGiftID.HasValue AndAlso .TaxRelationshipIDComboBox.SelectedValue IsNot Nothing Then .TaxRelationshipID_IsOther = RENNONOR.DataLayer.TaxRelationship.Get(.TaxRelationshipIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(TaxRelationship.Fields.ISOTHER)
      'text box logic
      If .TaxRelationshipID_IsOther = True Then
        ' The asterisk shows Other Relationship as required only when the chosen relationship is
        ' the "other" kind. The caption is set only when the screen is refreshed.
        .OtherRelationshipTextTextBox_Label.Caption = "Other Relationship: *"
      Else
        .OtherRelationshipTextTextBox_Label.Caption = "Other Relationship: "
      End If

      ' Tax Return Status Is Final? (Read-only, from Tax Return Level) VB/form logic
      If .TaxGiftID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TAXRETURNSTATUSID_ISFINAL)
      If Not .TaxGiftID.HasValue AndAlso .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL)

      ' -----------------------------------------------------------------------------------------------------------------
      ' 3   *** Assign RowVersion flags for VB/form-level logic
      If .TaxGiftID.HasValue Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(VERSIONNO)
      ' A new gift has no version of its own, so VersionNo comes from the parent tax return
      ' instead.
      If Not .TaxGiftID.HasValue AndAlso .TaxReturnID.HasValue Then .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Integer?)(TaxReturn_Simple.Fields.VERSIONNO)

      ' -----------------------------------------------------------------------------------------------------------------
      WFSV.IsSuppressEvents = False
      ' Loading or reverting the values is not a user change.
      Me.IsDirty = False

      Finally
        WFSV.IsSuppressEvents = False
      End Try
    End With
  End Sub

  ' ___________________________________________________________________________________________________________________
  ''' Accept all the current screen values as 'Initial' values for change detection purposes
  Public Sub SetControlInitialValues()
    With _cfg.Fields
      ' Only the gift date's initial value is captured here for change detection.
      .GiftDateDatePicker.InitialValue = .GiftDateDatePicker.Value
    End With
  End Sub

  ' ___________________________________________________________________________________________________________________
  Function GetScreenSubTitle() As String
    ' This is Nothing for a new gift, because GiftFullName is filled only when a saved gift is
    ' loaded.
    Return _cfg.Fields.GiftFullName
  End Function

  ' ___________________________________________________________________________________________________________________
  Public Function Main_PreSave() As Boolean

    With _cfg.Fields
      ' An empty amount passes. Only an entered amount below MinValue is rejected; for example,
      ' with MinValue 0, an amount of -1 fails.
      Dim errormessages As New List(Of String)

      ' Gift Amt
      If .GiftAmtTextBox.Value IsNot Nothing AndAlso .GiftAmtTextBox.Value < .GiftAmtTextBox.MinValue Then
        errormessages.Add($"* Gift Amt is less than the minimum value ({.GiftAmtTextBox.MinValue})")
      End If

      If errormessages.Count > 0 Then
        ' All messages are shown together in one box, one per line.
        MessageBoxHelper.ShowOK(String.Join(vbCrLf, errormessages))
      End If

      ' True lets the save go ahead.
      Return errormessages.Count = 0
    End With

  End Function

  ' ___________________________________________________________________________________________________________________
  ''' Save the selected row back to the database
  Public Function Main_Save() As Boolean
    With _cfg.Fields
      Dim result As ProcResult = RENNONOR.DataLayer.TaxGift_ToPerson.Save(.TaxGiftID, .TaxReturnID, .TSJTypeIDComboBox.SelectedValue, .CurrencyIDComboBox.SelectedValue, .GiftAmtTextBox.Value, .GiftDateDatePicker.Value, .GiftDescTextBox.Value, .GiftToFromTextTextBox.Value, .TaxRelationshipIDComboBox.SelectedValue, .OtherRelationshipTextTextBox.Value, .GiftReasonTextTextBox.Value, , )
      If result.Success Then
        ' After a first save, this holds the new row's ID, so the screen now refers to the saved
        ' gift.
        .TaxGiftID = result.ReturnValue
        Me.IsDirty = False
      Else
        ' Validation failures are only shown to the user; other failures are also logged.
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        MessageBoxHelper.ShowOK(result.UserErrorMessage())
      End If
      ' This is set on success as well as failure, so a stale row-version flag never survives a
      ' later save.
      _cfg.HasRowVersionValidation = result.HasRowVersionValidation ' remember if it hit a rowversion error
      Return result.Success
    End With

  End Function

  ' ___________________________________________________________________________________________________________________
  Public Function Delete() As Boolean
    Dim result As ProcResult = RENNONOR.DataLayer.TaxGift.Delete(_cfg.Fields.TaxGiftID, )
    If result.Success Then
      Return True
    Else
      ' Same split as on save: only non-validation failures are logged.
      If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
      MessageBoxHelper.ShowOK(result.UserErrorMessage())
      Return False
    End If
  End Function

End Class
End Namespace
