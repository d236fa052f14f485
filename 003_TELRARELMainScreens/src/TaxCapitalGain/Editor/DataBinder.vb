' Drives the capital gain editor by moving values between the controls in _cfg.Fields and the data
' layer. RefreshControls first puts the stored record into SCREENDATA.CacheItem through
' LoadScreenData, then loads the lookup lists and copies each stored value into its control. For a
' new entry, it takes defaults from the parent tax return instead. Main_PreSave checks the numeric
' limits before Main_Save writes the record and adopts the ID it returns, and Delete removes the
' record. The only state kept here is the IsDirty flag, since all field values live in the shared
' configuration.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TaxCapitalGainSilo = TELRAREL.Common.DAL.Silos.TaxCapitalGain

Namespace TaxCapitalGain.Editor
Public Class DataBinder
    ''' <summary>
    ''' Shared with the rest of the editor; every screen value is read and written through its
    ''' Fields, so this class holds no separate copy of the data.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Set to False at construction, after a completed refresh and after a successful save; nothing
    ''' in this class sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        Me.IsDirty = False
    End Sub

    ''' <summary>
    ''' Puts the record for the current ID into SCREENDATA.CacheItem, or clears it when there is no
    ''' ID, so the reads in RefreshControls always see this ID's row. Throws ScreenDataException
    ''' when the fetch fails or does not yield a single row; the True flag marks the row-count case.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields
            'Load Cache Items
            If .TaxCapitalGainID IsNot Nothing Then
                Dim cacheItem = RENNONOR.DataLayer.TaxCapitalGain.Get(.TaxCapitalGainID)
                With cacheItem
                    If Not .Success Then Throw New ScreenDataException(cacheItem)
                    If Not .IsSingleRow Then Throw New ScreenDataException(cacheItem, True)
                End With
                SCREENDATA.CacheItem = cacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With

    End Sub

    ''' <summary>
    ''' Order matters: the ID is reset from the spawn parameters before LoadScreenData runs, and
    ''' each combo box receives its lookup rows through Initialize before its SelectedValue is set
    ''' from the cache.
    ''' </summary>
    Public Sub RefreshControls()

        With _cfg.Fields

            ' Stops programmatic assignments from firing change handlers; the Finally block
            ' restores this even when a ScreenDataException escapes.
            WFSV.IsSuppressEvents = True
            Try

            'set new/dummy
            If Not _cfg.IsInitialised Then
                'Load initial values when nothing has been initialised
                .ClientID = Nothing
                .TaxCapitalGainID = Nothing
                .TaxReturnID = Nothing
                .CountryIDComboBox.SelectedValue = Nothing
                .CurrencyIDComboBox.SelectedValue = Nothing
                .PurchaseDateDatePicker.Value = Nothing
                .PurchasePriceTextBox.Value = Nothing
                .SaleDateDatePicker.Value = Nothing
                .SalePriceTextBox.Value = Nothing
                .ShareNameTextBox.Value = Nothing
                .ShareQtyTextBox.Value = Nothing
                .TSJTypeIDComboBox.SelectedValue = Nothing
                .InclSpouse_IsNo = False
                .TaxReturnStatusID_IsFinal = False
                .VersionNo = Nothing
                ' After the reset, the ID comes from the spawn parameters, so a screen opened with
                ' an ID loads that record and one opened without an ID starts a new entry.
                .TaxCapitalGainID = _cfg.SpawnParameters.TaxCapitalGainID
            End If

            'load existing data
            LoadScreenData()

            ' An early exit re-enables events here, and the Finally block below also resets
            ' them.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            'Data-bound Controls
            If .TaxCapitalGainID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxCapitalGainSilo.Fields.CLIENTID)
            If .TaxCapitalGainID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxCapitalGainSilo.Fields.TAXRETURNID)

            ' A new, uninitialised entry takes its parent tax return from the spawn parameters; an
            ' existing record has already taken it from its stored row.
            If .TaxCapitalGainID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

            'Comboboxes
            'Country
            SCREENDATA.CountryIDComboBox_CACHEITEM = RENNONOR.DataLayer.Country.Get(Nothing, True, False, True)
            With SCREENDATA.CountryIDComboBox_CACHEITEM
                If Not .Success Then Throw New ScreenDataException(SCREENDATA.CountryIDComboBox_CACHEITEM)
            End With
            ' Binds the lookup rows, with the ID column as the value and the name column as the
            ' displayed text.
            .CountryIDComboBox.Initialize(SCREENDATA.CountryIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Country.Fields.COUNTRYID, Common.DAL.Silos.Country.Fields.COUNTRYNAME)
            If .TaxCapitalGainID IsNot Nothing Then .CountryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxCapitalGainSilo.Fields.COUNTRYID)
            'Currency
            SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get()
            With SCREENDATA.CurrencyIDComboBox_CACHEITEM
                If Not .Success Then Throw New ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM)
            End With
            .CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Currency.Fields.CURRENCYID, Common.DAL.Silos.Currency.Fields.CURRENCYCODE)
            If .TaxCapitalGainID IsNot Nothing Then .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxCapitalGainSilo.Fields.CURRENCYID)
            If .TaxCapitalGainID IsNot Nothing Then .PurchaseDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(TaxCapitalGainSilo.Fields.PURCHASEDATE)
            If .TaxCapitalGainID IsNot Nothing Then .PurchasePriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TaxCapitalGainSilo.Fields.PURCHASEPRICE)
            If .TaxCapitalGainID IsNot Nothing Then .SaleDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(TaxCapitalGainSilo.Fields.SALEDATE)
            If .TaxCapitalGainID IsNot Nothing Then .SalePriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TaxCapitalGainSilo.Fields.SALEPRICE)
            If .TaxCapitalGainID IsNot Nothing Then .ShareNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxCapitalGainSilo.Fields.SHARENAME)
            If .TaxCapitalGainID IsNot Nothing Then .ShareQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TaxCapitalGainSilo.Fields.SHAREQTY)
            'TSJ Type
            SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get()
            With SCREENDATA.TSJTypeIDComboBox_CACHEITEM
                If Not .Success Then Throw New ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM)
            End With
            .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, TSJType.Fields.TSJTYPEID, TSJType.Fields.TSJTYPENAME)
            If .TaxCapitalGainID IsNot Nothing Then .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxCapitalGainSilo.Fields.TSJTYPEID)
            'Checkboxes
            If .TaxCapitalGainID IsNot Nothing Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxCapitalGainSilo.Fields.INCLSPOUSE_ISNO)
            ' For a new entry under a known tax return, the spouse flag, final-status flag and
            ' version number are read from that tax return instead. When neither ID is set, these
            ' keep the values they already hold.
            If .TaxCapitalGainID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.INCLSPOUSE_ISNO)
            If .TaxCapitalGainID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxCapitalGainSilo.Fields.TAXRETURNSTATUSID_ISFINAL)
            If .TaxCapitalGainID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL)
            'Internals
            If .TaxCapitalGainID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxCapitalGainSilo.Fields.VERSIONNO)
            If .TaxCapitalGainID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Integer?)(TaxReturn_Simple.Fields.VERSIONNO)

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' Reached only when the load finishes without an exception or an abort, so a failed or
            ' aborted refresh leaves IsDirty as it was.
            Me.IsDirty = False

        End With

    End Sub

    ''' <summary>
    ''' Records the currently shown dates as the initial values of the two date pickers; no other
    ''' control is touched.
    ''' </summary>
    Public Sub SetControlInitialValues()
        With _cfg.Fields
            .PurchaseDateDatePicker.InitialValue = .PurchaseDateDatePicker.Value
            .SaleDateDatePicker.InitialValue = .SaleDateDatePicker.Value
        End With
    End Sub


    ''' <summary>
    ''' Compares the purchase price, sale price and share quantity with each control's MinValue, and
    ''' skips empty values. For example, a purchase price of -5 with MinValue 0 adds one message.
    ''' All messages are shown together, one per line, and the function returns True only when none
    ''' were added.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields

            Dim errors As  new List(Of String)

            'Check min values
            If .PurchasePriceTextBox.Value IsNot Nothing AndAlso .PurchasePriceTextBox.Value  <  .PurchasePriceTextBox.MinValue Then errors.Add(String.Format("* Total Purchase Price is less than the minimum value ({0})", .PurchasePriceTextBox.MinValue))
            If .SalePriceTextBox.Value IsNot Nothing AndAlso .SalePriceTextBox.Value  <  .SalePriceTextBox.MinValue Then errors.Add(String.Format("* Total Sale Price is less than the minimum value ({0})", .SalePriceTextBox.MinValue))
            If .ShareQtyTextBox.Value IsNot Nothing AndAlso .ShareQtyTextBox.Value  <  .ShareQtyTextBox.MinValue Then errors.Add(String.Format("* No of Stocks is less than the minimum value ({0})", .ShareQtyTextBox.MinValue))

            If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)
            Return errors.Count = 0

        End With
    End Function

    Public Function Main_Save() As Boolean
        With _cfg.Fields

            ' Passes the current ID, or Nothing for a new entry, with the values in positional
            ' order; the last two arguments are left out so they take their defaults.
            Dim pr = RENNONOR.DataLayer.TaxCapitalGain.Save( .TaxCapitalGainID, .TaxReturnID, .TSJTypeIDComboBox.SelectedValue, .CountryIDComboBox.SelectedValue, .ShareNameTextBox.Value, .ShareQtyTextBox.Value, .PurchaseDateDatePicker.Value, .SaleDateDatePicker.Value, .CurrencyIDComboBox.SelectedValue, .PurchasePriceTextBox.Value, .SalePriceTextBox.Value,, )
            If pr.Success Then
                ' The returned ID becomes the current one, so a later save or delete passes this
                ' record's ID.
                .TaxCapitalGainID = pr.ReturnValue
                IsDirty = False
            Else
                ' Only failures that are not validation failures are logged; the user message is
                ' shown in both cases.
                If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
                MessageBoxHelper.ShowOK(pr.UserErrorMessage)
            End If

            ' Copied whether or not the save succeeded, replacing any earlier value.
            _cfg.HasRowVersionValidation = pr.HasRowVersionValidation

            Return pr.Success

        End With
    End Function

    ''' <summary>
    ''' Deletes the record for the current ID. On failure it logs non-validation errors, shows the
    ''' user message and returns False; IsDirty is left unchanged either way.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim pr = RENNONOR.DataLayer.TaxCapitalGain.Delete(_cfg.Fields.TaxCapitalGainID)
        If pr.Success Then
            Return True
        Else
            If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
            MessageBoxHelper.ShowOK(pr.UserErrorMessage)
            Return False
        End If
    End Function


End Class
End Namespace
