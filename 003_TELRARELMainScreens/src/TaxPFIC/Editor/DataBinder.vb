' Loads one TaxPFIC record into the editor controls held in the configuration's Fields, checks the
' entries, and writes them back or deletes the record. RefreshControls clears the controls on the
' first pass and takes the record ID from the spawn parameters. It then has LoadScreenData fetch
' the row into SCREENDATA.CacheItem and copies each column into its control, binding every combo
' box to a freshly fetched lookup list first. Main_PreSave checks numeric minimums, and Main_Save
' then sends every control value to the TaxPFIC save call and keeps the returned ID. Load failures
' throw ScreenDataException, while save and delete failures are logged when they are not
' validation failures and are shown to the user in a message box.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxPFIC.Editor
''' <summary>
''' Every method works on the same Fields object from the configuration it was given, so an ID
''' written by one method is what the next one uses. For example, the TaxPFICID set after a save is
''' the one a later refresh reloads or Delete removes.
''' </summary>
Public Class DataBinder
#Region "Private Members"
    ''' <summary>
    ''' Set once in the constructor. Every method reads and writes control values, record IDs and
    ''' flags such as IsInitialised and IsAbortAndClose through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#End Region
#Region "Public Properties"
    ''' <summary>
    ''' Cleared at the end of a completed RefreshControls and after a successful Main_Save. No code
    ''' in this class sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False
#End Region
    ''' <summary>
    ''' Only stores the configuration. No data is fetched until RefreshControls runs.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub
    ''' <summary>
    ''' Fetches the current record's row when TaxPFICID is set and puts it in SCREENDATA.CacheItem,
    ''' which is where RefreshControls reads every stored column. A failed fetch and a result that
    ''' is not exactly one row both throw before the cache is replaced.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .TaxPFICID IsNot Nothing Then
                Dim cacheItem As Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxPFIC.Get(.TaxPFICID, Nothing)
                ' The two failure cases are told apart only by the second ScreenDataException
                ' argument: False for an unsuccessful fetch, True when the fetch succeeded but did
                ' not return a single row.
                If Not cacheItem.Success Then
                    Throw New Structures.ScreenDataException(cacheItem, False, False)
                ElseIf Not cacheItem.IsSingleRow Then
                    Throw New Structures.ScreenDataException(cacheItem, True, False)
                End If
                ' This must be set before RefreshControls starts reading columns, because every
                ' GetSingleValue call there goes through this cache item.
                SCREENDATA.CacheItem = cacheItem
            Else
                ' With no record ID the cache is emptied, so no row from an earlier record stays
                ' behind. RefreshControls reads the cache only when TaxPFICID is set.
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub
    ''' <summary>
    ''' Fills every control for the current record. The first time it clears all fields; then it
    ''' loads the row and, for each control, either copies the stored column or, for a record
    ''' without an ID, leaves it as it is. Combo boxes are rebound to their lookup lists on every
    ''' call. Any failed lookup throws ScreenDataException out of this method, and IsDirty is then
    ''' left unchanged.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields
            ' Control events are switched off while values are assigned in code, so these
            ' assignments are not handled as user edits. The Finally block turns them back on on
            ' every exit path.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try
            ' Initialisation
            If Not _cfg.IsInitialised Then
                ' This clearing block runs only while IsInitialised is False. Once it is True, the
                ' values already in the controls and the ID set by Main_Save are kept across
                ' refreshes.
                .AddressID = Nothing
                .TaxPFICID = Nothing
                .TaxReturnID = Nothing
                .AccountRefTextBox.Value = Nothing
                .AcquiredDateDatePicker.Value = Nothing
                .AdditionalNoOfUnitsTextBox.Value = Nothing
                .AdditionalValueTextBox.Value = Nothing
                .AdditionalYNAnswerIDComboBox.SelectedValue = Nothing
                .AdditionDateDatePicker.Value = Nothing
                .CountryIDComboBox.SelectedValue = Nothing
                .CurrencyIDComboBox.SelectedValue = Nothing
                .DistributionAmtTextBox.Value = Nothing
                .DistributionDateDatePicker.Value = Nothing
                .EndDateDatePicker.Value = Nothing
                .EndOfYearValueTextBox.Value = Nothing
                .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue = Nothing
                .FirstYearFilingYNAnswerIDComboBox.SelectedValue = Nothing
                .FirstYearTradedYNAnswerIDComboBox.SelectedValue = Nothing
                .Form8621FiledYNAnswerIDComboBox.SelectedValue = Nothing
                .MarkToMarketYNAnswerIDComboBox.SelectedValue = Nothing
                .PastDistributionYear1AmtTextBox.Value = Nothing
                .PastDistributionYear2AmtTextBox.Value = Nothing
                .PastDistributionYear3AmtTextBox.Value = Nothing
                .PFICDescTextBox.Value = Nothing
                .PFICNameTextBox.Value = Nothing
                .QEFForeignPartnershipYNAnswerIDComboBox.SelectedValue = Nothing
                .QEFYNAnswerIDComboBox.SelectedValue = Nothing
                .SaleInCapitalGainYNAnswerIDComboBox.SelectedValue = Nothing
                .SoldYNAnswerIDComboBox.SelectedValue = Nothing
                .StartDateDatePicker.Value = Nothing
                .StartOfYearNoOfUnitsTextBox.Value = Nothing
                .StartOfYearValueTextBox.Value = Nothing
                .TSJTypeIDComboBox.SelectedValue = Nothing
                .UnreversedIinclusionYNAnswerIDComboBox.SelectedValue = Nothing
                ' These two flags are Booleans, so they are reset to False rather than Nothing.
                .InclSpouse_IsNo = False
                .TaxReturnStatusID_IsFinal = False
                ' After the clearing, TaxPFICID is taken from the spawn parameters. Nothing there
                ' leaves the screen on a new record with no row to load.
                .FullAddressTextBox.Value = Nothing
                ' Setting initial values
                .TaxPFICID = _cfg.SpawnParameters.TaxPFICID
            End If
            ' Makes the correct SELECT for the screen ready for re-initialisation
            LoadScreenData()
            ' LoadScreenData may leave the screen marked to abort. In that case nothing is copied
            ' into the controls, and the method leaves with events re-enabled.
            If _cfg.IsAbortAndClose Then
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                Exit Sub
            End If
            ' Screen
            If .TaxPFICID IsNot Nothing Then
                ' AddressID comes only from the stored row. For a new record it stays Nothing
                ' after the clearing, or keeps any value already in Fields on later refreshes.
                .AddressID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPFIC.Fields.ADDRESSID, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                ' An existing record supplies its own tax return ID. A new record takes it from
                ' the spawn parameters, and only on the first pass, so later refreshes keep the
                ' value already held.
                .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPFIC.Fields.TAXRETURNID, True)
            ElseIf Not _cfg.IsInitialised Then
                ' Example: spawned with no TaxPFICID and TaxReturnID 42, the screen gets
                ' TaxReturnID 42. Further down, the spouse and final-status flags are then read
                ' from tax return 42.
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If
            If .TaxPFICID IsNot Nothing Then
                ' Like every column copy below, this runs only when a record ID exists. A new
                ' record therefore keeps its cleared or user-entered value instead of being
                ' overwritten with Nothing.
                .AccountRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxPFIC.Fields.ACCOUNTREF, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                .AcquiredDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.TaxPFIC.Fields.ACQUIREDDATE, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                .AdditionalNoOfUnitsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.TaxPFIC.Fields.ADDITIONALNOOFUNITS, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                .AdditionalValueTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.TaxPFIC.Fields.ADDITIONALVALUE, True)
            End If
            ' Each combo box gets a new lookup fetch on every refresh, stored under its own
            ' SCREENDATA member. A failed fetch throws before the control is touched.
            SCREENDATA.AdditionalYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.AdditionalYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.AdditionalYNAnswerIDComboBox_CACHEITEM, False, False)
            Else
                ' The list is bound with its ID column as the value and its name column as the
                ' text. This happens before the saved ID is selected below, so the selection is
                ' applied against the freshly loaded items.
                .AdditionalYNAnswerIDComboBox.Initialize(SCREENDATA.AdditionalYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            End If
            If .TaxPFICID IsNot Nothing Then
                .AdditionalYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPFIC.Fields.ADDITIONALYNANSWERID, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                .AdditionDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.TaxPFIC.Fields.ADDITIONDATE, True)
            End If
            ' The country list is fetched and bound in the same way as the other combo boxes:
            ' fail, throw; succeed, bind; then select the stored ID.
            SCREENDATA.CountryIDComboBox_CACHEITEM = RENNONOR.DataLayer.Country.Get(Nothing, False, False, True, Nothing)
            If Not SCREENDATA.CountryIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.CountryIDComboBox_CACHEITEM, False, False)
            Else
                .CountryIDComboBox.Initialize(SCREENDATA.CountryIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Country.Fields.COUNTRYID, Common.DAL.Silos.Country.Fields.COUNTRYNAME)
            End If
            If .TaxPFICID IsNot Nothing Then
                .CountryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPFIC.Fields.COUNTRYID, True)
            End If
            SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, False, Nothing)
            If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM, False, False)
            Else
                ' Unlike the other combo boxes, this one shows the currency code column rather
                ' than a name column.
                .CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Currency.Fields.CURRENCYID, Common.DAL.Silos.Currency.Fields.CURRENCYCODE)
            End If
            If .TaxPFICID IsNot Nothing Then
                .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPFIC.Fields.CURRENCYID, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                .DistributionAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.TaxPFIC.Fields.DISTRIBUTIONAMT, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                .DistributionDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.TaxPFIC.Fields.DISTRIBUTIONDATE, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                .EndDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.TaxPFIC.Fields.ENDDATE, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                .EndOfYearValueTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.TaxPFIC.Fields.ENDOFYEARVALUE, True)
            End If
            ' Each YNAnswer combo makes its own YNAnswer fetch with identical arguments and keeps
            ' the result in its own SCREENDATA member, so the combos do not share a list object.
            SCREENDATA.FirstYearAcquiredYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.FirstYearAcquiredYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.FirstYearAcquiredYNAnswerIDComboBox_CACHEITEM, False, False)
            Else
                .FirstYearAcquiredYNAnswerIDComboBox.Initialize(SCREENDATA.FirstYearAcquiredYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            End If
            If .TaxPFICID IsNot Nothing Then
                .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPFIC.Fields.FIRSTYEARACQUIREDYNANSWERID, True)
            End If
            SCREENDATA.FirstYearFilingYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.FirstYearFilingYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.FirstYearFilingYNAnswerIDComboBox_CACHEITEM, False, False)
            Else
                .FirstYearFilingYNAnswerIDComboBox.Initialize(SCREENDATA.FirstYearFilingYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            End If
            If .TaxPFICID IsNot Nothing Then
                .FirstYearFilingYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPFIC.Fields.FIRSTYEARFILINGYNANSWERID, True)
            End If
            SCREENDATA.FirstYearTradedYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.FirstYearTradedYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.FirstYearTradedYNAnswerIDComboBox_CACHEITEM, False, False)
            Else
                .FirstYearTradedYNAnswerIDComboBox.Initialize(SCREENDATA.FirstYearTradedYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            End If
            If .TaxPFICID IsNot Nothing Then
                .FirstYearTradedYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPFIC.Fields.FIRSTYEARTRADEDYNANSWERID, True)
            End If
            SCREENDATA.Form8621FiledYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.Form8621FiledYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.Form8621FiledYNAnswerIDComboBox_CACHEITEM, False, False)
            Else
                .Form8621FiledYNAnswerIDComboBox.Initialize(SCREENDATA.Form8621FiledYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            End If
            If .TaxPFICID IsNot Nothing Then
                .Form8621FiledYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPFIC.Fields.FORM8621FILEDYNANSWERID, True)
            End If
            SCREENDATA.MarkToMarketYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.MarkToMarketYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.MarkToMarketYNAnswerIDComboBox_CACHEITEM, False, False)
            Else
                .MarkToMarketYNAnswerIDComboBox.Initialize(SCREENDATA.MarkToMarketYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            End If
            If .TaxPFICID IsNot Nothing Then
                .MarkToMarketYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPFIC.Fields.MARKTOMARKETYNANSWERID, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                .PastDistributionYear1AmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.TaxPFIC.Fields.PASTDISTRIBUTIONYEAR1AMT, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                .PastDistributionYear2AmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.TaxPFIC.Fields.PASTDISTRIBUTIONYEAR2AMT, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                .PastDistributionYear3AmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.TaxPFIC.Fields.PASTDISTRIBUTIONYEAR3AMT, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                .PFICDescTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxPFIC.Fields.PFICDESC, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                .PFICNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxPFIC.Fields.PFICNAME, True)
            End If
            SCREENDATA.QEFForeignPartnershipYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.QEFForeignPartnershipYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.QEFForeignPartnershipYNAnswerIDComboBox_CACHEITEM, False, False)
            Else
                .QEFForeignPartnershipYNAnswerIDComboBox.Initialize(SCREENDATA.QEFForeignPartnershipYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            End If
            If .TaxPFICID IsNot Nothing Then
                .QEFForeignPartnershipYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPFIC.Fields.QEFFOREIGNPARTNERSHIPYNANSWERID, True)
            End If
            SCREENDATA.QEFYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.QEFYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.QEFYNAnswerIDComboBox_CACHEITEM, False, False)
            Else
                .QEFYNAnswerIDComboBox.Initialize(SCREENDATA.QEFYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            End If
            If .TaxPFICID IsNot Nothing Then
                .QEFYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPFIC.Fields.QEFYNANSWERID, True)
            End If
            SCREENDATA.SaleInCapitalGainYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.SaleInCapitalGainYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.SaleInCapitalGainYNAnswerIDComboBox_CACHEITEM, False, False)
            Else
                .SaleInCapitalGainYNAnswerIDComboBox.Initialize(SCREENDATA.SaleInCapitalGainYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            End If
            If .TaxPFICID IsNot Nothing Then
                .SaleInCapitalGainYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPFIC.Fields.SALEINCAPITALGAINYNANSWERID, True)
            End If
            SCREENDATA.SoldYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.SoldYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.SoldYNAnswerIDComboBox_CACHEITEM, False, False)
            Else
                .SoldYNAnswerIDComboBox.Initialize(SCREENDATA.SoldYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            End If
            If .TaxPFICID IsNot Nothing Then
                .SoldYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPFIC.Fields.SOLDYNANSWERID, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                .StartDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.TaxPFIC.Fields.STARTDATE, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                .StartOfYearNoOfUnitsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.TaxPFIC.Fields.STARTOFYEARNOOFUNITS, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                .StartOfYearValueTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.TaxPFIC.Fields.STARTOFYEARVALUE, True)
            End If
            ' The TSJType list is bound to its ID and name columns like the other lookups, and the
            ' stored TSJTYPEID is selected after binding.
            SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(Nothing, False, Nothing)
            If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM, False, False)
            Else
                .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.TSJType.Fields.TSJTYPEID, Common.DAL.Silos.TSJType.Fields.TSJTYPENAME)
            End If
            If .TaxPFICID IsNot Nothing Then
                .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPFIC.Fields.TSJTYPEID, True)
            End If
            SCREENDATA.UnreversedIinclusionYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.UnreversedIinclusionYNAnswerIDComboBox_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(SCREENDATA.UnreversedIinclusionYNAnswerIDComboBox_CACHEITEM, False, False)
            Else
                .UnreversedIinclusionYNAnswerIDComboBox.Initialize(SCREENDATA.UnreversedIinclusionYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            End If
            If .TaxPFICID IsNot Nothing Then
                .UnreversedIinclusionYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxPFIC.Fields.UNREVERSEDIINCLUSIONYNANSWERID, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                ' For an existing record, this flag comes from the record's own row.
                .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxPFIC.Fields.INCLSPOUSE_ISNO, True)
            End If
            If .TaxPFICID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then
                ' For a new record under a known tax return, the flag is read from that return
                ' instead. This line and the final-status lookup below each make a separate
                ' TaxReturn_Simple fetch. With neither ID set, both flags keep their previous
                ' values, which are False after the first clearing.
                .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                ' Read the same way as InclSpouse_IsNo: from the record row when it exists,
                ' otherwise from the tax return.
                .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxPFIC.Fields.TAXRETURNSTATUSID_ISFINAL, True)
            End If
            If .TaxPFICID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then
                .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
            End If
            If .TaxPFICID IsNot Nothing Then
                ' An existing record takes the full address text straight from its own row.
                .FullAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxPFIC.Fields.FULLADDRESS, True)
            End If
            If .TaxPFICID Is Nothing AndAlso .AddressID IsNot Nothing Then
                ' For a new record, the address text is looked up only when an AddressID is
                ' already held. The first pass clears AddressID, so this applies on later
                ' refreshes after one has been set.
                .FullAddressTextBox.Value = RENNONOR.DataLayer.Address.Get(.AddressID, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.FULLADDRESS, True)
            End If
            ' Reached only when every load and lookup succeeded, so IsDirty is cleared only after
            ' a complete refresh.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            IsDirty = False
            Finally
                ' Runs after normal completion, after the abort exit and after any thrown
                ' ScreenDataException, so events are never left suppressed.
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Records the current values of the five date pickers as their initial values. It does not
    ''' load data, so it gives meaningful results only after RefreshControls has filled the pickers.
    ''' </summary>
    Public Sub SetControlInitialValues()
        With _cfg.Fields
            .AcquiredDateDatePicker.InitialValue = .AcquiredDateDatePicker.Value
            .AdditionDateDatePicker.InitialValue = .AdditionDateDatePicker.Value
            .DistributionDateDatePicker.InitialValue = .DistributionDateDatePicker.Value
            .EndDateDatePicker.InitialValue = .EndDateDatePicker.Value
            .StartDateDatePicker.InitialValue = .StartDateDatePicker.Value
        End With
    End Sub
    ''' <summary>
    ''' Checks the nine numeric boxes against their own MinValue and collects one line per failure.
    ''' All failures are shown together in a single message box, and the result is True only when
    ''' none failed. Maximums and the other controls are not checked here.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim validationMessages = New List(Of String)
            ' Empty boxes are skipped, because AndAlso stops before the comparison when Value is
            ' Nothing. Example: a Value of -5 against a MinValue of 0 adds a line that ends "(0)".
            If .AdditionalNoOfUnitsTextBox.Value IsNot Nothing AndAlso .AdditionalNoOfUnitsTextBox.Value < .AdditionalNoOfUnitsTextBox.MinValue Then
                validationMessages.Add($"* Additional No of Units is less than the minimum value ({.AdditionalNoOfUnitsTextBox.MinValue})")
            End If
            If .AdditionalValueTextBox.Value IsNot Nothing AndAlso .AdditionalValueTextBox.Value < .AdditionalValueTextBox.MinValue Then
                validationMessages.Add($"* Additional Units Value is less than the minimum value ({.AdditionalValueTextBox.MinValue})")
            End If
            If .DistributionAmtTextBox.Value IsNot Nothing AndAlso .DistributionAmtTextBox.Value < .DistributionAmtTextBox.MinValue Then
                validationMessages.Add($"* Distribution Amount is less than the minimum value ({.DistributionAmtTextBox.MinValue})")
            End If
            If .EndOfYearValueTextBox.Value IsNot Nothing AndAlso .EndOfYearValueTextBox.Value < .EndOfYearValueTextBox.MinValue Then
                validationMessages.Add($"* E.O.Y Share Value is less than the minimum value ({.EndOfYearValueTextBox.MinValue})")
            End If
            If .PastDistributionYear1AmtTextBox.Value IsNot Nothing AndAlso .PastDistributionYear1AmtTextBox.Value < .PastDistributionYear1AmtTextBox.MinValue Then
                validationMessages.Add($"* Past Distribution Year 1 is less than the minimum value ({.PastDistributionYear1AmtTextBox.MinValue})")
            End If
            If .PastDistributionYear2AmtTextBox.Value IsNot Nothing AndAlso .PastDistributionYear2AmtTextBox.Value < .PastDistributionYear2AmtTextBox.MinValue Then
                validationMessages.Add($"* Past Distribution Year 2 is less than the minimum value ({.PastDistributionYear2AmtTextBox.MinValue})")
            End If
            If .PastDistributionYear3AmtTextBox.Value IsNot Nothing AndAlso .PastDistributionYear3AmtTextBox.Value < .PastDistributionYear3AmtTextBox.MinValue Then
                validationMessages.Add($"* Past Distribution Year 3 is less than the minimum value ({.PastDistributionYear3AmtTextBox.MinValue})")
            End If
            If .StartOfYearNoOfUnitsTextBox.Value IsNot Nothing AndAlso .StartOfYearNoOfUnitsTextBox.Value < .StartOfYearNoOfUnitsTextBox.MinValue Then
                validationMessages.Add($"* Start Of Year Units is less than the minimum value ({.StartOfYearNoOfUnitsTextBox.MinValue})")
            End If
            If .StartOfYearValueTextBox.Value IsNot Nothing AndAlso .StartOfYearValueTextBox.Value < .StartOfYearValueTextBox.MinValue Then
                validationMessages.Add($"* Start Of Year Adjusted Cost is less than the minimum value ({.StartOfYearValueTextBox.MinValue})")
            End If
            ' The lines are joined with CR/LF, so three failures appear as three lines in one
            ' dialog.
            If validationMessages.Count > 0 Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationMessages), False)
            End If
            ' Main_Save does not call this check itself, so callers have to run it first and stop
            ' when it returns False.
            Return validationMessages.Count = 0
        End With
    End Function
    ''' <summary>
    ''' Sends every control value to the TaxPFIC save call. On success it keeps the returned ID and
    ''' clears IsDirty; on failure it shows the error message. Either way it copies the row-version
    ''' flag into the configuration and returns the call's success.
    ''' </summary>
    Public Function Main_Save() As Boolean
        With _cfg.Fields
            ' These arguments are matched by position, so their order must follow the save call's
            ' parameter list exactly. TaxPFICID is passed as it is, which is Nothing for a record
            ' that has not been saved yet. The last two arguments are always Nothing.
            Dim pr As Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxPFIC.Save(.TaxPFICID,
                                                                       .TaxReturnID,
                                                                       .PFICNameTextBox.Value,
                                                                       .TSJTypeIDComboBox.SelectedValue,
                                                                       .Form8621FiledYNAnswerIDComboBox.SelectedValue,
                                                                       .AccountRefTextBox.Value,
                                                                       .AddressID,
                                                                       .CountryIDComboBox.SelectedValue,
                                                                       .CurrencyIDComboBox.SelectedValue,
                                                                       .StartDateDatePicker.Value,
                                                                       .EndDateDatePicker.Value,
                                                                       .PFICDescTextBox.Value,
                                                                       .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue,
                                                                       .FirstYearTradedYNAnswerIDComboBox.SelectedValue,
                                                                       .FirstYearFilingYNAnswerIDComboBox.SelectedValue,
                                                                       .QEFYNAnswerIDComboBox.SelectedValue,
                                                                       .QEFForeignPartnershipYNAnswerIDComboBox.SelectedValue,
                                                                       .MarkToMarketYNAnswerIDComboBox.SelectedValue,
                                                                       .StartOfYearNoOfUnitsTextBox.Value,
                                                                       .AcquiredDateDatePicker.Value,
                                                                       .StartOfYearValueTextBox.Value,
                                                                       .SoldYNAnswerIDComboBox.SelectedValue,
                                                                       .SaleInCapitalGainYNAnswerIDComboBox.SelectedValue,
                                                                       .AdditionalYNAnswerIDComboBox.SelectedValue,
                                                                       .AdditionalNoOfUnitsTextBox.Value,
                                                                       .AdditionDateDatePicker.Value,
                                                                       .AdditionalValueTextBox.Value,
                                                                       .EndOfYearValueTextBox.Value,
                                                                       .UnreversedIinclusionYNAnswerIDComboBox.SelectedValue,
                                                                       .DistributionAmtTextBox.Value,
                                                                       .DistributionDateDatePicker.Value,
                                                                       .PastDistributionYear1AmtTextBox.Value,
                                                                       .PastDistributionYear2AmtTextBox.Value,
                                                                       .PastDistributionYear3AmtTextBox.Value,
                                                                       Nothing,
                                                                       Nothing
                                                                       )
            If pr.Success Then
                ' The returned value becomes the record ID. A new record is then treated as
                ' existing, so the next RefreshControls reloads it from its saved row.
                .TaxPFICID = pr.ReturnValue
                IsDirty = False
            Else
                'Failed
                If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
                ' The message box is shown for every failure. Only failures that are not
                ' validation failures are also logged on the line above.
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
            End If
            ' This is copied after both success and failure, so the configuration always reflects
            ' the latest save attempt.
            _cfg.HasRowVersionValidation = pr.HasRowVersionValidation
            Return pr.Success
        End With
    End Function
    ''' <summary>
    ''' Deletes the record with the current TaxPFICID and returns whether the delete succeeded.
    ''' Neither IsDirty nor the held ID is changed here.
    ''' </summary>
    Public Function Delete() As Boolean
        ' The two trailing arguments are passed as Nothing, the same as on the other data-layer
        ' calls in this class.
        Dim pr As Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxPFIC.Delete(_cfg.Fields.TaxPFICID, Nothing, Nothing)
        If pr.Success Then
            Return True
        Else
            'Failed
            ' If it gets to here, just present the message returned
            If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
            ' As in Main_Save, the user message is shown for every failure, while logging on the
            ' line above happens only when the failure is not a validation failure.
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
            ' The caller gets False and the screen keeps its current record and values.
            Return False
        End If
    End Function
End Class
End Namespace
