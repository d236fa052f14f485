' Binds one tax payment record between the data layer and the editor controls held in the shared
' configuration. RefreshControls first loads the record into SCREENDATA through LoadScreenData. It
' then fills each picklist from its own lookup fetch and copies the stored values into the
' controls. For a new record, it copies the inclusion, version and status flags from the parent
' tax return instead. Main_PreSave checks the amount, Main_Save writes every control value in one
' call and keeps the returned key, and Delete removes the record by that key.
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers


Namespace TaxPayment_NonUS.Editor
Public Class DataBinder
  ''' <summary>
  ''' Supplies the Fields, the IsInitialised and IsAbortAndClose flags and the SpawnParameters that
  ''' every method here reads or writes.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' This class only ever clears the flag: in the constructor, after a refresh and after a
  ''' successful save.
  ''' </summary>
  Public Property IsDirty As Boolean = False


  Public Sub New(configuration As Configuration)
    _cfg = configuration
    Me.IsDirty = False
  End Sub


  ''' <summary>
  ''' Uses the current key. A failed fetch, or one that does not report a single row, throws. A
  ''' Nothing key means a new record, so CacheItem is cleared, and every later read of CacheItem is
  ''' guarded by a TaxPaymentID check.
  ''' </summary>
  Private Sub LoadScreenData()
    With _cfg.Fields

      'Get the CacheITem and validate it
      Const MULTIPLE_ROWS_RETURNED As Boolean = True
      If .TaxPaymentID IsNot Nothing Then
        Dim s As CacheItem = RENNONOR.DataLayer.TaxPayment.Get(.TaxPaymentID)
        If Not s.Success Then Throw New ScreenDataException(s)
        If Not s.IsSingleRow Then Throw New ScreenDataException(s, MULTIPLE_ROWS_RETURNED)
        SCREENDATA.CacheItem = s
      Else
        SCREENDATA.CacheItem = Nothing
      End If
    End With
  End Sub

  Public Sub RefreshControls()
    With _cfg.Fields
      Dim s As CacheItem
      ' Stops control change handlers from firing while values are loaded. The Finally block turns
      ' this back off even when a ScreenDataException escapes partway.
      WFSV.IsSuppressEvents = True
      Try

      'Set Defaults
      If Not _cfg.IsInitialised Then
        .TaxPaymentID = Nothing ' this is the PK of the main table being edited in this screen
        .TaxReturnID = Nothing
        .CountryIDComboBox.SelectedValue = Nothing
        .CurrencyIDComboBox.SelectedValue = Nothing
        .TaxAmtTextBox.Value = Nothing
        .TaxDateDatePicker.Value = Nothing
        .TaxPaymentTypeIDComboBox.SelectedValue = Nothing
        .TaxTypeIDComboBox.SelectedValue = Nothing
        .TSJTypeIDComboBox.SelectedValue = Nothing
        .InclSpouse_IsNo = False
        .IsVersion2OrGreater = False
        .TaxReturnStatusID_IsFinal = False
        .VersionNo = Nothing
        ' The key is reset and then taken from the spawn parameters only on the first load. Later
        ' refreshes keep the current key, including one assigned by Main_Save.
        .TaxPaymentID = _cfg.SpawnParameters.TaxPaymentID
     End If

      'Populate controls from SCREENDATA cache
      LoadScreenData()

      'If nothing was returned, AbortAndClose will be True and we should not proceed
      If _cfg.IsAbortAndClose Then
        ' Events are re-enabled before leaving early. The Finally block would also do this.
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      ' For an existing payment, the parent tax return comes from the stored row. For a new
      ' payment on first load, it comes from the spawn parameters on the next line.
      If .TaxPaymentID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxPayment.Fields.TAXRETURNID)
      If .TaxPaymentID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

      'Set the complex picklist DataSources to the Cache
      SCREENDATA.CountryIDComboBox_CACHEITEM = RENNONOR.DataLayer.Country.Get(Nothing, False, False, True)
      ' Each lookup list is fetched fresh on every refresh, and a failed fetch aborts the whole
      ' refresh.
      If Not SCREENDATA.CountryIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CountryIDComboBox_CACHEITEM)
      .CountryIDComboBox.Initialize(SCREENDATA.CountryIDComboBox_CACHEITEM.Data, Silos.Country.Fields.CountryID, Silos.Country.Fields.CountryName)
      ' Selections are copied only for existing records, so on first load a new record keeps the
      ' Nothing values set above.
      If .TaxPaymentID IsNot Nothing Then .CountryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxPayment.Fields.COUNTRYID)

      SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, False)
      If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM)
      .CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, Silos.Currency.Fields.CurrencyID, Silos.Currency.Fields.CurrencyCode)
      If .TaxPaymentID IsNot Nothing Then .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxPayment.Fields.CURRENCYID)

      If .TaxPaymentID IsNot Nothing Then .TaxAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxPayment.Fields.TAXAMT)

      If .TaxPaymentID IsNot Nothing Then .TaxDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TaxPayment.Fields.TAXDATE)

      SCREENDATA.TaxPaymentTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxPaymentType.Get()
      If Not SCREENDATA.TaxPaymentTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TaxPaymentTypeIDComboBox_CACHEITEM)
      .TaxPaymentTypeIDComboBox.Initialize(SCREENDATA.TaxPaymentTypeIDComboBox_CACHEITEM.Data, Silos.TaxPaymentType.Fields.TaxPaymentTypeID, Silos.TaxPaymentType.Fields.TaxPaymentTypeName)
      If .TaxPaymentID IsNot Nothing Then .TaxPaymentTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxPayment.Fields.TAXPAYMENTTYPEID)

      SCREENDATA.TaxTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxType.Get()
      If Not SCREENDATA.TaxTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TaxTypeIDComboBox_CACHEITEM)
      .TaxTypeIDComboBox.Initialize(SCREENDATA.TaxTypeIDComboBox_CACHEITEM.Data, Silos.TaxType.Fields.TaxTypeID, Silos.TaxType.Fields.TaxTypeName)
      If .TaxPaymentID IsNot Nothing Then .TaxTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxPayment.Fields.TAXTYPEID)

      SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(Nothing, True)
      If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM)
      .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, Silos.TSJType.Fields.TSJTypeID, Silos.TSJType.Fields.TSJTypeName)
      If .TaxPaymentID IsNot Nothing Then .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxPayment.Fields.TSJTYPEID)

      If .TaxPaymentID IsNot Nothing Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxPayment.Fields.INCLSPOUSE_ISNO)
      ' For a new payment, this flag and the three below are inherited from the tax return. For
      ' example, with TaxPaymentID Nothing and TaxReturnID 7, each flag is read from return 7,
      ' which is fetched again on each of the four lines. With both IDs Nothing, the defaults
      ' stay.
      If .TaxPaymentID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then s = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID) : .InclSpouse_IsNo = s.GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO)

      If .TaxPaymentID IsNot Nothing Then .IsVersion2OrGreater = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxPayment.Fields.ISVERSION2ORGREATER)
      If .TaxPaymentID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then s = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID) : .IsVersion2OrGreater = s.GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.ISVERSION2ORGREATER)

      ' This runs after IsVersion2OrGreater is settled above, so the asterisk reflects the loaded
      ' value.
      If .IsVersion2OrGreater = True Then .TaxPaymentTypeIDComboBox_Label.Caption = "Payment or Refund?: *" Else .TaxPaymentTypeIDComboBox_Label.Caption = "Payment or Refund?: "

      If .TaxPaymentID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxPayment.Fields.TAXRETURNSTATUSID_ISFINAL)
      If .TaxPaymentID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then s = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID) : .TaxReturnStatusID_IsFinal = s.GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL)

      If .TaxPaymentID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxPayment.Fields.VERSIONNO)
      If .TaxPaymentID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then s = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID) : .VersionNo = s.GetSingleValue(Of Integer?)(Silos.TaxReturn_Simple.Fields.VERSIONNO)


      WFSV.IsSuppressEvents = False
      ' Loading values is not a user edit, so the screen starts clean.
      Me.IsDirty = False
      Finally
        WFSV.IsSuppressEvents = False
      End Try
    End With
  End Sub
  ''' <summary>
  ''' Takes the date picker's current value as its baseline. Calling this before RefreshControls
  ''' would capture the defaults instead of the loaded date.
  ''' </summary>
  Public Sub SetControlInitialValues()
    With _cfg.Fields
      .TaxDateDatePicker.InitialValue = .TaxDateDatePicker.Value
    End With
  End Sub
  ''' <summary>
  ''' A blank amount passes. For example, with MinValue 0 and an amount of -5, one message is shown
  ''' and False is returned, which stops the save.
  ''' </summary>
  Public Function Main_PreSave() As Boolean
    With _cfg.Fields
      Dim errorMessages As New List(Of String)
      If .TaxAmtTextBox.Value IsNot Nothing AndAlso .TaxAmtTextBox.Value < .TaxAmtTextBox.MinValue Then errorMessages.Add($"* Tax Amt is less than the minimum value ({ .TaxAmtTextBox.MinValue })")
      If errorMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorMessages))
      Return (errorMessages.Count = 0)
    End With
  End Function
  Public Function Main_Save() As Boolean
    With _cfg.Fields
      ' A Nothing key here means the row is new. All values go in a single call, in this argument
      ' order.
      Dim procResult = RENNONOR.DataLayer.TaxPayment_NonUS.Save(.TaxPaymentID, .TaxReturnID, .TSJTypeIDComboBox.SelectedValue, .TaxPaymentTypeIDComboBox.SelectedValue, .CountryIDComboBox.SelectedValue, .TaxTypeIDComboBox.SelectedValue, .TaxDateDatePicker.Value, .CurrencyIDComboBox.SelectedValue, .TaxAmtTextBox.Value)
      If procResult.Success Then
        ' Storing the returned key makes later saves and refreshes target the same row.
        .TaxPaymentID = procResult.ReturnValue
        Me.IsDirty = False

      Else
      ' Only non-validation failures are logged, but the user always sees the message.
      If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
      MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
      End If
      ' Recorded whether the save succeeded or failed, so the configuration reflects the latest
      ' save attempt.
      _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
    Return procResult.Success
    End With
  End Function

  ''' <summary>
  ''' Deletes by the current key. Neither the key nor IsDirty is changed on success.
  ''' </summary>
  Public Function Delete() As Boolean
    Dim procResult As ProcResult = RENNONOR.DataLayer.TaxPayment.Delete(_cfg.Fields.TaxPaymentID)
    If procResult.Success Then
      Return True
    Else
      If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
      MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
      Return False
    End If
  End Function

End Class
End Namespace
