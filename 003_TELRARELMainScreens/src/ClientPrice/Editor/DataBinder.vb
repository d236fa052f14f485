' Loads one client price record into an editor's controls, validates the entered values and saves
' or deletes the record through the data layer. RefreshControls decides per field whether to read
' from an existing record or to build a new one. For an existing record, values come from the
' cached row that LoadScreenData fetches. For a new record, values come from spawn parameters and
' from lookups on the chosen engagement letter and currency, and the configuration's custom
' methods recalculate dependent values. Main_PreSave is a check that returns False when a value is
' below its minimum, Main_Save writes the control values, and Delete removes the record, all
' sharing the configuration's field set.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Helpers.ColumnDefinition
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace ClientPrice.Editor

 Public Class DataBinder

  ''' <summary>
  ''' Shared editor configuration that holds the field and control set, spawn parameters, custom
  ''' methods and status flags read and written by every method here.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' This class only clears the flag: in the constructor, at the end of RefreshControls and after a
  ''' successful save.
  ''' </summary>
  Public Property IsDirty As Boolean = False

  Public Sub New(configuration As Configuration)
   _cfg = configuration
   IsDirty = False
  End Sub


#Region " Main "

#Region " Load screen data "

  ''' <summary>
  ''' Has no return value; it publishes the loaded row through SCREENDATA.CacheItem, which
  ''' RefreshControls then reads field by field.
  ''' </summary>
  Private Sub LoadScreenData()
   With _cfg.Fields
    ' A missing ClientPriceID means a new record, so there is nothing to load and the cache item
    ' is cleared instead.
    If .ClientPriceID.HasValue Then
     Dim screenCacheItem As CacheItem = RENNONOR.DataLayer.ClientPrice.Get(.ClientPriceID)
     If Not screenCacheItem.Success Then Throw New ScreenDataException(screenCacheItem, False, False)
     ' A failed query and a query that returns other than exactly one row are reported separately
     ' through the exception's second argument.
     If Not screenCacheItem.IsSingleRow Then Throw New ScreenDataException(screenCacheItem, True, False)
     SCREENDATA.CacheItem = screenCacheItem
    Else
     SCREENDATA.CacheItem = Nothing
    End If
   End With
  End Sub

#End Region

#Region " RefreshControls "

  ''' <summary>
  ''' Can run more than once: the clearing and spawn-parameter steps happen only while the
  ''' configuration is not initialised, and every other step repeats on each call.
  ''' </summary>
  Public Sub RefreshControls()

   With _cfg.Fields

    ' Event suppression is switched on while controls are filled, and switched off again on both
    ' normal exits.
    WFSV.IsSuppressEvents = True

    If Not _cfg.IsInitialised Then

     '*** Set the control value objects to NOTHING (ie. UNASSIGNED)
     .ClientPriceID = Nothing
     ' Clearing every value first means a new record starts blank, and the spawn-parameter steps
     ' below fill in only ClientID and ProjectTypeID.
     .PrevYearClientPrice = Nothing
     .PrevYearCurrencyID = Nothing
     .ClientFullPriceTextTextBox.Value = Nothing
     .ClientID = Nothing
     .ClientPriceTextBox.Value = Nothing
     .ClientPricePercentTextBox.Value = Nothing
     .FormQtyTextBox.Value = Nothing
     .PrevYearClientFullPriceTextTextBox.Value = Nothing
     .PrevYearClientPriceTextTextBox.Value = Nothing
     .ProjectComplexityIDComboBox.SelectedValue = Nothing
     .ProjectTypeIDComboBox.SelectedValue = Nothing
     .StandardFullPriceTextTextBox.Value = Nothing
     .StandardPriceTextBox.Value = Nothing
     .TaxYearFromComboBox.SelectedValue = Nothing
     .TaxYearToComboBox.SelectedValue = Nothing
     .EngagementLetterIDComboBox.SelectedValue = Nothing
     .CalendarYear = Nothing
     .CurrencyID = Nothing
     .CurrencyCodeTextBox.Value = Nothing

     '*** Initialise the key fields
     .ClientPriceID = _cfg.SpawnParameters.ClientPriceID

    End If

    '*** Load all the data from the database
    LoadScreenData()

    ' Checked right after the load step; when set, the method returns without filling any control
    ' and turns suppression off first.
    If _cfg.IsAbortAndClose Then
     WFSV.IsSuppressEvents = False
     Exit Sub
    End If

    '*** Display the object values in the form

    If .ClientPriceID.HasValue Then   ' Normal situation

     ' The True argument on each GetSingleValue call is passed the same way for every field read
     ' from the cached row.
     .PrevYearClientPrice = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.ClientPrice.Fields.PREVYEARCLIENTPRICE, True)

    End If

    If .ClientPriceID.HasValue Then   ' Normal situation

     .PrevYearCurrencyID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientPrice.Fields.PREVYEARCURRENCYID, True)

    End If

    If .ClientPriceID.HasValue Then   ' Normal situation

     .ClientFullPriceTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ClientPrice.Fields.CLIENTFULLPRICETEXT, True)

    End If

    If .ClientPriceID.HasValue Then   ' Normal situation

     .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientPrice.Fields.CLIENTID, True)

    End If

    ' ClientID comes from the spawn parameters only on the first refresh of a new record, so a
    ' later refresh keeps whatever value it has by then.
    If Not .ClientPriceID.HasValue Then   ' New situation (from firing another form's RECORD button)

     If Not _cfg.IsInitialised Then

      .ClientID = _cfg.SpawnParameters.ClientID

     End If


    End If

    ' Must follow the ClientID assignment above, because the selector's display text is looked up
    ' from that ID.
    ClientIDSelector_SetDisplayValue()

    If .ClientPriceID.HasValue Then   ' Normal situation

     .ClientPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.ClientPrice.Fields.CLIENTPRICE, True)

    End If

    ' For a new record on its first refresh the text box was just cleared, so this custom method
    ' runs only on a later refresh when a value already exists.
    If Not .ClientPriceID.HasValue Then   ' New situation (from firing another form's RECORD button)

     If .ClientPriceTextBox.Value IsNot Nothing Then

      ' Call the ClientPriceTextBox.Validated event
      _cfg.CustomMethodResult = _cfg.CustomMethods.ClientPriceTextBox_Validated(.ClientPriceTextBox, Nothing)

      ' Show the RESULT object details
      If _cfg.CustomMethodResult.HasMessage Then
       MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
      End If

     End If

    End If

    If .ClientPriceID.HasValue Then   ' Normal situation

     .ClientPricePercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.ClientPrice.Fields.CLIENTPRICEPERCENT, True)

    End If

    If .ClientPriceID.HasValue Then   ' Normal situation

     .FormQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientPrice.Fields.FORMQTY, True)

    End If

    ' The same rule as the fee field applies: on the first refresh of a new record the quantity
    ' was cleared, so CalcFullPrice runs only on a later refresh.
    If Not .ClientPriceID.HasValue Then   ' New situation (from firing another form's RECORD button)

     If .FormQtyTextBox.Value IsNot Nothing Then

      ' Call the FormQtyTextBox.Validated event
      _cfg.CustomMethodResult = _cfg.CustomMethods.CalcFullPrice(.FormQtyTextBox, Nothing)

      ' Show the RESULT object details
      If _cfg.CustomMethodResult.HasMessage Then
       MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
      End If

     End If

    End If

    If .ClientPriceID.HasValue Then   ' Normal situation

     .PrevYearClientFullPriceTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ClientPrice.Fields.PREVYEARCLIENTFULLPRICETEXT, True)

    End If

    If .ClientPriceID.HasValue Then   ' Normal situation

     .PrevYearClientPriceTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ClientPrice.Fields.PREVYEARCLIENTPRICETEXT, True)

    End If

    ' The complexity list is fetched and bound on every refresh, for new and existing records
    ' alike, before any value is selected.
    SCREENDATA.ProjectComplexityIDComboBox_CACHEITEM = RENNONOR.DataLayer.ProjectComplexity.Get(Nothing)
    If Not SCREENDATA.ProjectComplexityIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProjectComplexityIDComboBox_CACHEITEM, False, False)

    ' Populate the combobox
    .ProjectComplexityIDComboBox.Initialize(SCREENDATA.ProjectComplexityIDComboBox_CACHEITEM.Data,
            Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYID, Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYNAME)

    If .ClientPriceID.HasValue Then   ' Normal situation

     ' Set the combobox value
     .ProjectComplexityIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientPrice.Fields.PROJECTCOMPLEXITYID, True)

    End If

    If Not .ClientPriceID.HasValue Then   ' New situation (from firing another form's RECORD button)

     If .ProjectComplexityIDComboBox.SelectedValue IsNot Nothing Then

      ' Call the ProjectComplexityIDComboBox.SelectedValueChanged event
      _cfg.CustomMethodResult = _cfg.CustomMethods.ProjectComplexityIDComboBox_SelectedValueChanged(.ProjectComplexityIDComboBox, Nothing)

      ' Show the RESULT object details
      If _cfg.CustomMethodResult.HasMessage Then
       MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
      End If

     End If

    End If

    ' The first argument is True only for a new record, so the list requested differs between new
    ' and existing records.
    SCREENDATA.ProjectTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ProjectType_SimpleList.Get(Not .ClientPriceID.HasValue, Nothing, Nothing, False)
    If Not SCREENDATA.ProjectTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProjectTypeIDComboBox_CACHEITEM, False, False)

    ' Populate the combobox
    .ProjectTypeIDComboBox.Initialize(SCREENDATA.ProjectTypeIDComboBox_CACHEITEM.Data,
            Silos.ProjectType_SimpleList.Fields.PROJECTTYPEID, Silos.ProjectType_SimpleList.Fields.PROJECTTYPECODE)

    If .ClientPriceID.HasValue Then   ' Normal situation

     ' Set the combobox value
     .ProjectTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientPrice.Fields.PROJECTTYPEID, True)

    End If

    ' The spawn-parameter project type is applied only on the first refresh of a new record. The
    ' CalcAll step below then runs when a type is selected.
    If Not .ClientPriceID.HasValue Then   ' New situation (from firing another form's RECORD button)

     If Not _cfg.IsInitialised Then

      .ProjectTypeIDComboBox.SelectedValue = _cfg.SpawnParameters.ProjectTypeID

     End If

    End If

    If Not .ClientPriceID.HasValue Then   ' New situation (from firing another form's RECORD button)

     If .ProjectTypeIDComboBox.SelectedValue IsNot Nothing Then

      ' Call the ProjectTypeIDComboBox.SelectedValueChanged event
      _cfg.CustomMethodResult = _cfg.CustomMethods.CalcAll(.ProjectTypeIDComboBox, Nothing)

      ' Show the RESULT object details
      If _cfg.CustomMethodResult.HasMessage Then
       MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
      End If

     End If

    End If

    If .ClientPriceID.HasValue Then   ' Normal situation

     .StandardFullPriceTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ClientPrice.Fields.STANDARDFULLPRICETEXT, True)

    End If

    If .ClientPriceID.HasValue Then   ' Normal situation

     .StandardPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.ClientPrice.Fields.STANDARDPRICE, True)

    End If

    ' Both tax-year combo boxes request the same list with the same arguments, but each keeps its
    ' own cache item.
    SCREENDATA.TaxYearFromComboBox_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(True, False, False, False, False, False, False, Nothing, False, True, Nothing)
    If Not SCREENDATA.TaxYearFromComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TaxYearFromComboBox_CACHEITEM, False, False)

    ' Populate the combobox
    .TaxYearFromComboBox.Initialize(SCREENDATA.TaxYearFromComboBox_CACHEITEM.Data,
            Silos.CalendarYear.Fields.CALENDARYEAR, Silos.CalendarYear.Fields.CALENDARYEAR)

    If .ClientPriceID.HasValue Then   ' Normal situation

     ' Set the combobox value
     .TaxYearFromComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientPrice.Fields.TAXYEARFROM, True)

    End If

    If Not .ClientPriceID.HasValue Then   ' New situation (from firing another form's RECORD button)

     If .TaxYearFromComboBox.SelectedValue IsNot Nothing Then

      ' Call the TaxYearFromComboBox.SelectedValueChanged event
      _cfg.CustomMethodResult = _cfg.CustomMethods.TaxYearFromComboBox_SelectedValueChanged(.TaxYearFromComboBox, Nothing)

      ' Show the RESULT object details
      If _cfg.CustomMethodResult.HasMessage Then
       MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
      End If

     End If

    End If

    SCREENDATA.TaxYearToComboBox_CACHEITEM = RENNONOR.DataLayer.CalendarYear.Get(True, False, False, False, False, False, False, Nothing, False, True, Nothing)
    If Not SCREENDATA.TaxYearToComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TaxYearToComboBox_CACHEITEM, False, False)

    ' Populate the combobox
    .TaxYearToComboBox.Initialize(SCREENDATA.TaxYearToComboBox_CACHEITEM.Data,
            Silos.CalendarYear.Fields.CALENDARYEAR, Silos.CalendarYear.Fields.CALENDARYEAR)

    If .ClientPriceID.HasValue Then   ' Normal situation

     ' Set the combobox value
     .TaxYearToComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientPrice.Fields.TAXYEARTO, True)

    End If

    If Not .ClientPriceID.HasValue Then   ' New situation (from firing another form's RECORD button)

     If .TaxYearToComboBox.SelectedValue IsNot Nothing Then

      ' Call the TaxYearToComboBox.SelectedValueChanged event
      _cfg.CustomMethodResult = _cfg.CustomMethods.TaxYearToComboBox_SelectedValueChanged(.TaxYearToComboBox, Nothing)

      ' Show the RESULT object details
      If _cfg.CustomMethodResult.HasMessage Then
       MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
      End If

     End If

    End If

    ' The engagement letter list depends on the client: the combo box is enabled and bound to that
    ' client's letters only when ClientID is set, and otherwise it is disabled and left unbound.
    If .ClientID IsNot Nothing Then 'dependency

     .EngagementLetterIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

     SCREENDATA.EngagementLetterIDComboBox_CACHEITEM = RENNONOR.DataLayer.EngagementLetter_SimpleList.Get(.ClientID)
     If Not SCREENDATA.EngagementLetterIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.EngagementLetterIDComboBox_CACHEITEM, False, False)

     ' Populate the combobox
     .EngagementLetterIDComboBox.Initialize(SCREENDATA.EngagementLetterIDComboBox_CACHEITEM.Data,
             Silos.EngagementLetter_SimpleList.Fields.ENGAGEMENTLETTERID, Silos.EngagementLetter_SimpleList.Fields.ENGAGEMENTLETTERNAME)

    Else 'dependency

     .EngagementLetterIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

    End If

    ' For an existing record the stored letter is selected whatever branch the dependency check
    ' above took.
    If .ClientPriceID.HasValue Then   ' Normal situation

     ' Set the combobox value
     .EngagementLetterIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientPrice.Fields.ENGAGEMENTLETTERID, True)

    End If

    If Not .ClientPriceID.HasValue Then   ' New situation (from firing another form's RECORD button)

     If .EngagementLetterIDComboBox.SelectedValue IsNot Nothing Then

      ' Call the EngagementLetterIDComboBox.SelectedValueChanged event
      _cfg.CustomMethodResult = _cfg.CustomMethods.CalcAll(.EngagementLetterIDComboBox, Nothing)

      ' Show the RESULT object details
      If _cfg.CustomMethodResult.HasMessage Then
       MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
      End If

     End If

    End If

    If .ClientPriceID.HasValue Then   ' Normal situation

     .CalendarYear = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientPrice.Fields.CALENDARYEAR, True)

    End If

    ' A new record takes its calendar year from the selected engagement letter's own row. The same
    ' letter is fetched again below for the currency.
    If Not .ClientPriceID.HasValue Then   ' New situation (from firing another form's RECORD button)

     If .EngagementLetterIDComboBox.SelectedValue IsNot Nothing Then

      .CalendarYear = RENNONOR.DataLayer.EngagementLetter.Get(.EngagementLetterIDComboBox.SelectedValue).GetSingleValue(Of Integer?)(Silos.EngagementLetter.Fields.CALENDARYEAR, True)

     End If

    End If

    If .ClientPriceID.HasValue Then   ' Normal situation

     .CurrencyID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientPrice.Fields.CURRENCYID, True)

    End If

    ' CurrencyID must be set here, before the currency-code step below, because a new record's
    ' code is looked up from this ID.
    If Not .ClientPriceID.HasValue Then   ' New situation (from firing another form's RECORD button)

     If .EngagementLetterIDComboBox.SelectedValue IsNot Nothing Then

      .CurrencyID = RENNONOR.DataLayer.EngagementLetter.Get(.EngagementLetterIDComboBox.SelectedValue).GetSingleValue(Of Integer?)(Silos.EngagementLetter.Fields.CURRENCYID, True)

     End If

    End If

    If .ClientPriceID.HasValue Then   ' Normal situation

     .CurrencyCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ClientPrice.Fields.CURRENCYCODE, True)

    End If

    ' For a new record the currency code is looked up only when the engagement letter step above
    ' produced a CurrencyID; otherwise the code stays as it was.
    If Not .ClientPriceID.HasValue Then   ' New situation (from firing another form's RECORD button)

     If .CurrencyID IsNot Nothing Then

      .CurrencyCodeTextBox.Value = RENNONOR.DataLayer.Currency.Get(.CurrencyID, False, False, Nothing).GetSingleValue(Of String)(Silos.Currency.Fields.CURRENCYCODE, True)

     End If

    End If

    '*** Fini
    WFSV.IsSuppressEvents = False
    ' Cleared last, so values set during the refresh, including those from custom methods, do not
    ' count as pending user changes.
    IsDirty = False

   End With

  End Sub

#End Region


#Region " SetControlInitialValues "

  Public Sub SetControlInitialValues()
  End Sub

#End Region

#Region " UserControl Code "

  ''' <summary>
  ''' Turns ClientID into the selector's display text. It shows the first matching row's client
  ''' name, or clears the text when there is no ID or the search returns no rows.
  ''' </summary>
  Public Sub ClientIDSelector_SetDisplayValue()

   With _cfg.Fields

    If .ClientID.HasValue Then

     ' The search is by ID only, so only the first returned row is read.
     Dim clientCacheItem As CacheItem = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, False)
     If Not clientCacheItem.Success Then Throw New ScreenDataException(clientCacheItem, False, False)


     If clientCacheItem.IsEmpty Then
      .ClientIDSelector.Value = Nothing
     Else
      .ClientIDSelector.Value = clientCacheItem.Data.Rows(0).Field(Of String)(Silos.Client_Search.Fields.CLIENTNAME)
     End If

    Else

     .ClientIDSelector.Value = Nothing

    End If

   End With

  End Sub

#End Region


#End Region

#Region " Save "

  ''' <summary>
  ''' Runs before saving and returns True only when no value is below its minimum; empty values are
  ''' not checked. For example, with a quantity minimum of 1 and an entered 0, one message is added
  ''' and False is returned.
  ''' </summary>
  Public Function Main_PreSave() As Boolean

   With _cfg.Fields

    ' Empty list of messages
    Dim _messages As New List(Of String)

    If .ClientPriceTextBox.Value IsNot Nothing AndAlso
     .ClientPriceTextBox.Value < .ClientPriceTextBox.MinValue Then

     _messages.Add($"* Client Project Fee is less than the minimum value ({ .ClientPriceTextBox.MinValue})")

    End If

    If .FormQtyTextBox.Value IsNot Nothing AndAlso
      .FormQtyTextBox.Value < .FormQtyTextBox.MinValue Then

     _messages.Add($"* Expected Form Qty is less than the minimum value ({ .FormQtyTextBox.MinValue})")

    End If

    ' Display the messages
    If _messages.Count > 0 Then
     ' All problems are shown together in one message box, one per line, rather than stopping at
     ' the first.
     MessageBoxHelper.ShowOK(String.Join(vbCrLf, _messages), False)
    End If

    Return _messages.Count = 0

   End With

  End Function

  ''' <summary>
  ''' Sends the current control values to the data layer and returns whether the write succeeded. A
  ''' new record passes a missing ClientPriceID.
  ''' </summary>
  Public Function Main_Save() As Boolean
   With _cfg.Fields

    Dim _procResult As ProcResult = RENNONOR.DataLayer.ClientPrice.Save(.ClientPriceID, .EngagementLetterIDComboBox.SelectedValue, .ProjectTypeIDComboBox.SelectedValue, .ProjectComplexityIDComboBox.SelectedValue, .TaxYearFromComboBox.SelectedValue, .TaxYearToComboBox.SelectedValue, .FormQtyTextBox.Value, .ClientPriceTextBox.Value, .StandardPriceTextBox.Value, Nothing)
    If _procResult.Success Then
     ' Storing the returned ID makes later refreshes and saves treat the record as existing, so
     ' RefreshControls loads it from the database.
     .ClientPriceID = _procResult.ReturnValue
     IsDirty = False
    Else
     ' Every failure shows its user message, but only failures that are not validation failures
     ' are also logged.
     If _procResult.IsNotValidation Then MainForm.LogScreenProcResultError(_procResult)
     MessageBoxHelper.ShowOK(_procResult.UserErrorMessage(Nothing, Nothing), False)
    End If
    ' The row-version flag is copied on both success and failure so the caller can react to it.
    _cfg.HasRowVersionValidation = _procResult.HasRowVersionValidation
    Return _procResult.Success
   End With
  End Function

#End Region


#Region " Delete "

  ''' <summary>
  ''' Deletes the record named by the current ClientPriceID and returns whether that succeeded.
  ''' Failures are handled as in Main_Save: all show a message, and only non-validation ones are
  ''' logged.
  ''' </summary>
  Public Function Delete() As Boolean

   Dim _procResult As ProcResult = RENNONOR.DataLayer.ClientPrice.Delete(_cfg.Fields.ClientPriceID, Nothing)

   If _procResult.Success Then

    Return True

   Else

    If _procResult.IsNotValidation Then
     MainForm.LogScreenProcResultError(_procResult)
    End If

    MessageBoxHelper.ShowOK(_procResult.UserErrorMessage(Nothing, Nothing), False)
    Return False

   End If

  End Function

#End Region


 End Class

End Namespace
