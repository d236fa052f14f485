' DataBinder moves one tax gift record between the data layer and the editor controls held in the
' configuration's Fields. RefreshControls clears the fields on first use, loads the gift row into
' SCREENDATA.CacheItem through LoadScreenData, fills each lookup combo box and copies the row's
' values into the controls. For a new gift with a parent tax return, some flags are read from that
' tax return instead. Main_PreSave validates the input before Main_Save writes it and stores the
' returned ID, and Delete removes the current gift. Both refresh and a successful save reset
' IsDirty.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace TaxGift_FromPerson.Editor

  <System.Diagnostics.CodeAnalysis.SuppressMessage("Performance", "CA1822:Mark members as static")>
  Public Class DataBinder

    ''' <summary>
    ''' Set False by the constructor, at the end of a completed RefreshControls and after a
    ''' successful Main_Save; nothing here sets it True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    ''' <summary>
    ''' Supplies the Fields (control values and IDs), spawn parameters and the IsInitialised,
    ''' IsAbortAndClose and HasRowVersionValidation flags.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub


    ''' <summary>
    ''' With a gift ID, it throws unless the fetch succeeded and returned exactly one row; the True
    ''' argument marks the row-count case. Without an ID, the cache item is cleared, and every later
    ''' read of it in RefreshControls is guarded by the same ID check.
    ''' </summary>
    Private Sub LoadScreenData()

      With _cfg.Fields

        If .TaxGiftID IsNot Nothing Then

          Dim myCacheItem As CacheItem = RENNONOR.DataLayer.TaxGift.Get(.TaxGiftID)

          If Not myCacheItem.Success Then
            Throw New Structures.ScreenDataException(myCacheItem)
          ElseIf Not myCacheItem.IsSingleRow Then
            Throw New Structures.ScreenDataException(myCacheItem, True)
          End If

          SCREENDATA.CacheItem = myCacheItem

        Else
          SCREENDATA.CacheItem = Nothing
        End If

      End With

    End Sub


    Public Sub RefreshControls()

      With _cfg.Fields

        ' Programmatic assignments below must not fire change handlers, so suppression is lifted
        ' at both normal exits.
        WFSV.IsSuppressEvents = True   'Stop WinForms events firing

        ' On the first pass, every field is cleared and only then is TaxGiftID taken from the
        ' spawn parameters. Later refreshes keep the current ID, such as one assigned by
        ' Main_Save, so the saved row is reloaded.
        If Not _cfg.IsInitialised Then

          .GiftFullName = Nothing

          .TaxGiftID = CType(Nothing, Integer?)
          .TaxReturnID = CType(Nothing, Integer?)

          .CurrencyIDComboBox.SelectedValue = CType(Nothing, Integer?)
          .GiftAmtTextBox.Value = Nothing
          .GiftDateDatePicker.Value = CType(Nothing, Date?)
          .GiftDescTextBox.Value = Nothing
          .GiftReasonTextTextBox.Value = Nothing
          .GiftToFromTextTextBox.Value = Nothing
          .OtherRelationshipTextTextBox.Value = Nothing
          .TaxRelationshipIDComboBox.SelectedValue = CType(Nothing, Integer?)
          .TSJTypeIDComboBox.SelectedValue = CType(Nothing, Integer?)
          .InclSpouse_IsNo = False
          .TaxRelationshipID_IsOther = False
          .TaxReturnStatusID_IsFinal = False

          .VersionNo = CType(Nothing, Integer?)

          .TaxGiftID = _cfg.SpawnParameters.TaxGiftID

        End If

        LoadScreenData()

        ' The early exit still re-enables events but leaves IsDirty as it was.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        If .TaxGiftID IsNot Nothing Then .GiftFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxGift.Fields.GIFTFULLNAME, True)

        If .TaxGiftID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxGift.Fields.TAXRETURNID, True)
        ' A new gift takes its parent tax return ID from the spawn parameters only on the first
        ' pass, and later refreshes keep the value already held.
        If .TaxGiftID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
        End If



        ' Each lookup is fetched and checked, and its combo box is initialised with ID and display
        ' columns before the saved ID is selected, so the list holds that value when it is set.
        SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get()

        If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then
          Throw New Structures.ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM)
        End If

        .CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, DAL.Silos.Currency.Fields.CURRENCYID, DAL.Silos.Currency.Fields.CURRENCYCODE)

        If .TaxGiftID IsNot Nothing Then .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxGift.Fields.CURRENCYID, True)

        If .TaxGiftID IsNot Nothing Then .GiftAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.TaxGift.Fields.GIFTAMT, True)

        If .TaxGiftID IsNot Nothing Then .GiftDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.TaxGift.Fields.GIFTDATE, True)

        If .TaxGiftID IsNot Nothing Then .GiftDescTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxGift.Fields.GIFTDESC, True)

        If .TaxGiftID IsNot Nothing Then .GiftReasonTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxGift.Fields.GIFTREASONTEXT, True)

        If .TaxGiftID IsNot Nothing Then .GiftToFromTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxGift.Fields.GIFTTOFROMTEXT, True)

        If .TaxGiftID IsNot Nothing Then .OtherRelationshipTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxGift.Fields.OTHERRELATIONSHIPTEXT, True)


        SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxRelationship.Get()

        If Not SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM.Success Then
          Throw New Structures.ScreenDataException(SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM)
        End If

        .TaxRelationshipIDComboBox.Initialize(SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM.Data, DAL.Silos.TaxRelationship.Fields.TAXRELATIONSHIPID, DAL.Silos.TaxRelationship.Fields.TAXRELATIONSHIPNAME)

        If .TaxGiftID IsNot Nothing Then .TaxRelationshipIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxGift.Fields.TAXRELATIONSHIPID, True)

        SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get()

        If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then
          Throw New Structures.ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM)
        End If

        .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, DAL.Silos.TSJType.Fields.TSJTYPEID, DAL.Silos.TSJType.Fields.TSJTYPENAME)

        If .TaxGiftID IsNot Nothing Then .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxGift.Fields.TSJTYPEID, True)

        If .TaxGiftID IsNot Nothing Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxGift.Fields.INCLSPOUSE_ISNO, True)
        If (.TaxGiftID Is Nothing) AndAlso (.TaxReturnID IsNot Nothing) Then .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)

        If .TaxGiftID IsNot Nothing Then .TaxRelationshipID_IsOther = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxGift.Fields.TAXRELATIONSHIPID_ISOTHER, True)
        ' For a new gift, the Other flag comes from the chosen relationship row, and only when the
        ' combo box already holds a value.
        If .TaxGiftID Is Nothing AndAlso .TaxRelationshipIDComboBox.SelectedValue IsNot Nothing Then .TaxRelationshipID_IsOther = RENNONOR.DataLayer.TaxRelationship.Get(.TaxRelationshipIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(DAL.Silos.TaxRelationship.Fields.ISOTHER, True)
        ' The asterisk in the caption shows the text box is expected when the relationship is
        ' Other.
        Select Case .TaxRelationshipID_IsOther
          Case True
            .OtherRelationshipTextTextBox_Label.Caption = "Other Relationship: *"
          Case Else
            .OtherRelationshipTextTextBox_Label.Caption = "Other Relationship: "
        End Select

        If .TaxGiftID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxGift.Fields.TAXRETURNSTATUSID_ISFINAL, True)
        If (.TaxGiftID Is Nothing) AndAlso (.TaxReturnID IsNot Nothing) Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)

        If .TaxGiftID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxGift.Fields.VERSIONNO, True)
        ' A new gift takes its version number from the parent tax return row rather than from a
        ' gift row.
        If (.TaxGiftID Is Nothing) AndAlso (.TaxReturnID IsNot Nothing) Then .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO, True)

        WFSV.IsSuppressEvents = False
        ' The values just loaded match stored data, so the screen starts clean.
        IsDirty = False

      End With

    End Sub


    ''' <summary>
    ''' Only the date picker records its loaded value as the initial value.
    ''' </summary>
    Public Sub SetControlInitialValues()

      With _cfg.Fields

        .GiftDateDatePicker.InitialValue = .GiftDateDatePicker.Value
      End With

    End Sub


    ''' <summary>
    ''' For a new gift the first pass leaves this Nothing, and it is only set when a gift ID exists.
    ''' </summary>
    Public Function GetScreenSubTitle() As String

      GetScreenSubTitle = _cfg.Fields.GiftFullName

    End Function


    ''' <summary>
    ''' The only check is the minimum amount, and an empty amount passes. For example, with MinValue
    ''' 0 and an amount of -5, one message is shown and False is returned. All messages are joined
    ''' one per line in a single box.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields

        Dim myMsgs As New List(Of String)

        If .GiftAmtTextBox.Value IsNot Nothing AndAlso .GiftAmtTextBox.Value < .GiftAmtTextBox.MinValue Then
          myMsgs.Add($"* Gift Amt is less than the minimum value ({.GiftAmtTextBox.MinValue})")
        End If

        If myMsgs.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbCrLf, myMsgs), False)
        End If

        Main_PreSave = (myMsgs.Count = 0)

      End With

    End Function


    Public Function Main_Save() As Boolean

      With _cfg.Fields

        ' A new gift passes a null TaxGiftID. On success the returned value becomes the ID, so the
        ' next save or refresh treats the record as existing.
        Dim SaveResult As ProcResult = RENNONOR.DataLayer.TaxGift_FromPerson.Save(.TaxGiftID,
                                                                              .TaxReturnID,
                                                                              .TSJTypeIDComboBox.SelectedValue,
                                                                              .CurrencyIDComboBox.SelectedValue,
                                                                              .GiftAmtTextBox.Value,
                                                                              .GiftDateDatePicker.Value,
                                                                              .GiftDescTextBox.Value,
                                                                              .GiftToFromTextTextBox.Value,
                                                                              .TaxRelationshipIDComboBox.SelectedValue,
                                                                              .OtherRelationshipTextTextBox.Value,
                                                                              .GiftReasonTextTextBox.Value)

        If SaveResult.Success Then

          .TaxGiftID = SaveResult.ReturnValue

          IsDirty = False

        Else

          ' Only failures that are not validation failures are logged; validation failures are
          ' just shown to the user.
          If SaveResult.IsNotValidation Then MainForm.LogScreenProcResultError(SaveResult)

          MessageBoxHelper.ShowOK(SaveResult.UserErrorMessage)

        End If

        ' This is copied whether or not the save succeeded.
        _cfg.HasRowVersionValidation = SaveResult.HasRowVersionValidation

        Return SaveResult.Success

      End With

    End Function


    ''' <summary>
    ''' Deletes the gift identified by the current TaxGiftID and returns True on success. On failure
    ''' it logs non-validation errors, shows the message and returns False. IsDirty is not changed.
    ''' </summary>
    Public Function Delete() As Boolean

      Dim DeleteResult As ProcResult = RENNONOR.DataLayer.TaxGift.Delete(_cfg.Fields.TaxGiftID)

      If DeleteResult.Success Then
        Delete = True
      Else
        If DeleteResult.IsNotValidation Then MainForm.LogScreenProcResultError(DeleteResult)
        MessageBoxHelper.ShowOK(DeleteResult.UserErrorMessage)
        Delete = False
      End If

    End Function

  End Class

End Namespace
