' Loads one non-US tax dividend record and its country, currency and TSJ type lookup lists into
' the controls held by the shared Configuration, then validates, saves or deletes that record
' through the data layer. RefreshControls must run first: it settles TaxDividendID, calls
' LoadScreenData to fill SCREENDATA.CacheItem, and copies values into the controls while screen
' events are suppressed. Main_PreSave checks minimum amounts before Main_Save sends the control
' values to the save procedure. Main_Save writes the returned id back into the fields, so a later
' save, refresh or Delete acts on that record.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace TaxDividend_NonUS.Editor
    Public Class DataBinder
        ''' <summary>
        ''' All methods read and write record keys and control values through _cfg.Fields, so the
        ''' caller and this binder share one view of the screen state.
        ''' </summary>
        Private ReadOnly _cfg As Configuration


        ''' <summary>
        ''' Within this class the flag is only ever cleared: at construction, after a completed
        ''' refresh and after a successful save.
        ''' </summary>
        Private _IsDirty As Boolean = False
        Public Property IsDirty() As Boolean
            Get
                Return _IsDirty
            End Get
            Set(Value As Boolean)
                _IsDirty = Value
            End Set
        End Property


        ''' <summary>
        ''' Only stores the configuration; no data is fetched until RefreshControls is called.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            IsDirty = False

            _cfg = configuration

            IsDirty = False


        End Sub


        ''' <summary>
        ''' For an existing record, fetches its single row into SCREENDATA.CacheItem and throws
        ''' ScreenDataException if the call fails or returns other than one row; the second flag is
        ''' True only for the row-count case. For a new record the cache item is Nothing, which is
        ''' why every read of it in RefreshControls is guarded by a TaxDividendID check.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .TaxDividendID IsNot Nothing Then
                    Dim TaxDividendCacheItem As CacheItem = RENNONOR.DataLayer.TaxDividend.Get(.TaxDividendID, Nothing)
                    If Not TaxDividendCacheItem.Success Then Throw New Structures.ScreenDataException(TaxDividendCacheItem, False, False)
                    If Not TaxDividendCacheItem.IsSingleRow Then Throw New Structures.ScreenDataException(TaxDividendCacheItem, True, False)
                    SCREENDATA.CacheItem = TaxDividendCacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub


        Public Sub RefreshControls()
            With _cfg.Fields
                Settings.IsSuppressEvents = True   'Suppress all screen events while we load the screen

                ' On first load every field is wiped and TaxDividendID is seeded from the spawn
                ' parameters. Once initialised, the current TaxDividendID is kept, for example the
                ' id Main_Save just assigned, so the refresh reloads that record.
                If Not _cfg.IsInitialised Then

                    .ClientID = Nothing
                    .HasProformaData = False
                    .TaxDividendID = Nothing
                    .TaxReturnID = Nothing
                    .CountryIDComboBox.SelectedValue = Nothing
                    .CurrencyIDComboBox.SelectedValue = Nothing
                    .DividendAmtTextBox.Value = Nothing
                    .PayerNameTextBox.Value = Nothing
                    .PriorYearDividendAmtUSDTextBox.Value = Nothing
                    .TaxAmtTextBox.Value = Nothing
                    .TSJTypeIDComboBox.SelectedValue = Nothing
                    .InclSpouse_IsNo = False
                    .TaxReturnStatusID_IsFinal = False
                    .VersionNo = Nothing

                    .TaxDividendID = _cfg.SpawnParameters.TaxDividendID
                End If

                LoadScreenData()

                ' Checked after the record load; the early exit turns events back on but leaves
                ' IsDirty as it was.
                If _cfg.IsAbortAndClose Then
                    Settings.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Each record value is copied only for an existing record, because CacheItem is
                ' Nothing otherwise.
                If .TaxDividendID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxDividend.Fields.CLIENTID, True)
                If .TaxDividendID IsNot Nothing Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxDividend.Fields.HASPROFORMADATA, True)
                If .TaxDividendID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxDividend.Fields.TAXRETURNID, True)

                ' A new record takes its parent tax return from the spawn parameters, and only on
                ' first load, so a refresh keeps the current TaxReturnID.
                If .TaxDividendID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

                ' Each lookup list is fetched and bound before the record's id is assigned to
                ' SelectedValue, so the selection is made against a populated list; a failed fetch
                ' throws before the combo is touched.
                SCREENDATA.CountryIDComboBox_CACHEITEM = RENNONOR.DataLayer.Country.Get(Nothing, True, False, True, Nothing)
                If Not SCREENDATA.CountryIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.CountryIDComboBox_CACHEITEM, False, False)
                .CountryIDComboBox.Initialize(SCREENDATA.CountryIDComboBox_CACHEITEM.Data, DAL.Silos.Country.Fields.COUNTRYID, DAL.Silos.Country.Fields.COUNTRYNAME)
                If .TaxDividendID IsNot Nothing Then .CountryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxDividend.Fields.COUNTRYID, True)

                SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, False, Nothing)
                If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM, False, False)
                .CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, DAL.Silos.Currency.Fields.CURRENCYID, DAL.Silos.Currency.Fields.CURRENCYCODE)
                If .TaxDividendID IsNot Nothing Then .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxDividend.Fields.CURRENCYID, True)

                If .TaxDividendID IsNot Nothing Then .DividendAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.TaxDividend.Fields.DIVIDENDAMT, True)
                If .TaxDividendID IsNot Nothing Then .PayerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxDividend.Fields.PAYERNAME, True)
                If .TaxDividendID IsNot Nothing Then .PriorYearDividendAmtUSDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.TaxDividend.Fields.PRIORYEARDIVIDENDAMTUSD, True)
                If .TaxDividendID IsNot Nothing Then .TaxAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.TaxDividend.Fields.TAXAMT, True)

                SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(Nothing, False, Nothing)
                If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM, False, False)
                .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, DAL.Silos.TSJType.Fields.TSJTYPEID, DAL.Silos.TSJType.Fields.TSJTYPENAME)
                If .TaxDividendID IsNot Nothing Then .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxDividend.Fields.TSJTYPEID, True)

                'SET CONTROL VALUES       
                If .TaxDividendID IsNot Nothing Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxDividend.Fields.INCLSPOUSE_ISNO, True)
                ' For a new record under a tax return, the spouse flag, final-status flag and
                ' version come from the tax return row instead. TaxReturn_Simple.Get is called
                ' once per value and its Success is not checked here. For example, with
                ' TaxDividendID Nothing and TaxReturnID 5, return 5 is fetched three times. With
                ' both ids Nothing these fields keep the values from the reset above.
                If .TaxDividendID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .InclSpouse_IsNo = CType(RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing), CacheItem).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
                If .TaxDividendID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxDividend.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                If .TaxDividendID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = CType(RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing), CacheItem).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                If .TaxDividendID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxDividend.Fields.VERSIONNO, True)
                If .TaxDividendID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .VersionNo = CType(RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing), CacheItem).GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO, True)
            End With

            ' The values just loaded are not user edits, so the dirty flag is cleared once events
            ' are live again.
            Settings.IsSuppressEvents = False
            IsDirty = False
        End Sub


        Public Sub SetControlInitialValues()
            'NOOP
        End Sub


        ''' <summary>
        ''' Collects every failed check, shows them in one message box joined by CRLF, and returns
        ''' True only when none failed. Empty amounts skip the check. For example, with MinValue 0
        ''' and a dividend of -5, one message is shown and the result is False.
        ''' </summary>
        Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim ValidationErrors As New List(Of String)

                If .DividendAmtTextBox.Value IsNot Nothing AndAlso .DividendAmtTextBox.Value < .DividendAmtTextBox.MinValue Then
                    ValidationErrors.Add($"* Dividend Amt is less than the minimum value ({ .DividendAmtTextBox.MinValue})")
                End If
                If .TaxAmtTextBox.Value IsNot Nothing AndAlso .TaxAmtTextBox.Value < .TaxAmtTextBox.MinValue Then
                    ValidationErrors.Add($"* Tax Withheld (optional) is less than the minimum value ({ .TaxAmtTextBox.MinValue})")
                End If

                If ValidationErrors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, ValidationErrors), False)

                Return (ValidationErrors.Count = 0)
            End With
        End Function


        Public Function Main_Save() As Boolean
            With _cfg.Fields
                ' TaxDividendID is Nothing for a new record and set for an existing one. The
                ' control values are passed as they stand, and the last two arguments are always
                ' Nothing.
                Dim RENNONORProcResult As DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxDividend_NonUS.Save(.TaxDividendID, .TaxReturnID, .PayerNameTextBox.Value, .TSJTypeIDComboBox.SelectedValue, .CountryIDComboBox.SelectedValue, .CurrencyIDComboBox.SelectedValue, .DividendAmtTextBox.Value, .TaxAmtTextBox.Value, Nothing, Nothing)

                If RENNONORProcResult.Success Then
                    ' The returned id turns a new record into an existing one, so the next save
                    ' updates it rather than inserting again.
                    .TaxDividendID = RENNONORProcResult.ReturnValue
                    IsDirty = False
                Else
                    ' Validation failures are not logged but are still shown to the user, with the
                    ' same message path as other errors.
                    If RENNONORProcResult.IsNotValidation Then LogScreenProcResultError(RENNONORProcResult)
                    MessageBoxHelper.ShowOK(RENNONORProcResult.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' Copied whether or not the save succeeded, so the caller can inspect the
                ' row-version outcome after a failure.
                _cfg.HasRowVersionValidation = RENNONORProcResult.HasRowVersionValidation

                Return RENNONORProcResult.Success
            End With
        End Function


        Public Function Delete() As Boolean
            ' Deletes the record identified by the current TaxDividendID and returns True only on
            ' success. A failure is handled as in Main_Save: it is logged unless it is a
            ' validation failure, and the user message is shown.
            Dim RENNONORProcResult As DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxDividend.Delete(_cfg.Fields.TaxDividendID, Nothing, Nothing)

            If RENNONORProcResult.Success Then
                Return True
            Else
                If RENNONORProcResult.IsNotValidation Then LogScreenProcResultError(RENNONORProcResult)
                MessageBoxHelper.ShowOK(RENNONORProcResult.UserErrorMessage(Nothing, Nothing), False)
                Return False
            End If
        End Function


    End Class
End Namespace
