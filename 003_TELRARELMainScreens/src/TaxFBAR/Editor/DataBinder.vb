' Loads one TaxFBAR record into an editor screen, fills its lookup lists, checks a few amounts,
' and saves or deletes the record. The controls, scalar ids and flags all live on the shared
' configuration's Fields object. The loaded row and every lookup list are kept in the SCREENDATA
' holder. RefreshControls calls LoadScreenData first and then reads that row, so the row is
' fetched before any control is filled. Main_Save does no checking of its own, so Main_PreSave's
' minimum-value checks only apply if it runs before Main_Save. After a successful save the record
' id is stored in Fields, so the next refresh reloads the saved row instead of starting a new one.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers

Namespace TaxFBAR.Editor
    ''' <summary>
    ''' Keeps only a reference to the configuration and a dirty flag. Everything it reads or writes
    ''' for the screen goes through _cfg.Fields, SCREENDATA and the global Settings flag, so several
    ''' binders on the same configuration would share that state.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' Source of the screen's Fields, spawn parameters, custom methods and status flags such as
        ''' IsInitialised and IsAbortAndClose. Every method here reads or writes through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared by the constructor, at the end of RefreshControls and after a successful
        ''' Main_Save. Nothing in this class sets it to True, so a refresh or a save always leaves
        ''' the screen marked as unchanged.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' Only stores the configuration. No data is loaded until RefreshControls is called.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Puts the current record's cached row into SCREENDATA.CacheItem, or clears it when there
        ''' is no id. Both failure checks throw the same exception type and differ only in the
        ''' second flag. So a failed query and a result that is not a single row can be told apart
        ''' by whoever catches it.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .TaxFBARID.HasValue Then
                    ' The id comes from Fields, not from the spawn parameters. On a refresh after
                    ' Main_Save has stored a new id, this fetches the saved row.
                    Dim LoadedItem As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxFBAR.Get(.TaxFBARID, Nothing)
                    ' Tested before IsSingleRow, so a failed query is reported as a failure rather
                    ' than as a row-count problem.
                    If Not LoadedItem.Success Then Throw New Structures.ScreenDataException(LoadedItem, False, False)
                    If Not LoadedItem.IsSingleRow Then Throw New Structures.ScreenDataException(LoadedItem, True, False)
                    SCREENDATA.CacheItem = LoadedItem
                Else
                    ' Clearing the cache item drops any row left over from an earlier record.
                    ' Every read of CacheItem in RefreshControls is guarded by TaxFBARID.HasValue,
                    ' so the Nothing value is never read.
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Builds the whole screen from scratch. On first use it resets every field and takes the
        ''' record id from the spawn parameters, then loads the row. Each lookup combo is refilled
        ''' from the data layer every time, and its selection is set from the row only when a record
        ''' id exists. When there is no id, a few values are derived from related rows instead: the
        ''' spouse flag from the tax return, the joint and signature flags from the ownership type,
        ''' and the branch address from the address table. Two combos are dependent lists, filtered
        ''' by ownership type and by country.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields
                ' Stays raised while controls are cleared and filled, and is lowered on both
                ' normal exits: the abort exit and the end of the method.
                Settings.IsSuppressEvents = True

                ' The reset runs only before the configuration is initialised. Later refreshes
                ' keep the current ids and flags, so a record saved from a new screen keeps its
                ' new TaxFBARID and TaxReturnID across the reload.
                If Not _cfg.IsInitialised Then
                    .BranchAddressID = Nothing
                    .HasProformaData = False
                    .TaxFBARID = Nothing
                    .TaxReturnID = Nothing
                    .AccountCashAmtTextBox.Value = Nothing
                    .AccountCurrencyIDComboBox.SelectedValue = Nothing
                    .AccountHoldsYearEndCashYNAnswerIDComboBox.SelectedValue = Nothing
                    .AccountIncludesSharesYNAnswerIDComboBox.SelectedValue = Nothing
                    .AccountOwnershipTypeIDComboBox.SelectedValue = Nothing
                    .AccountRefTextBox.Value = Nothing
                    .BankNameTextBox.Value = Nothing
                    .CanadianRESPThresholdYNAnswerIDComboBox.SelectedValue = Nothing
                    .CanadianTFSATypeIDComboBox.SelectedValue = Nothing
                    .CloseDateDatePicker.Value = Nothing
                    .ClosedThisYearYNAnswerIDComboBox.SelectedValue = Nothing
                    .CountryIDComboBox.SelectedValue = Nothing
                    .EarntInterestIncomeYNAnswerIDComboBox.SelectedValue = Nothing
                    .HighestPeakBalanceTextBox.Value = Nothing
                    .JointAccountHolderRelationshipTextTextBox.Value = Nothing
                    .JointAccountHolderTextTextBox.Value = Nothing
                    .LifeInsuranceTypeIDComboBox.SelectedValue = Nothing
                    .OpenDateDatePicker.Value = Nothing
                    .OpenedThisYearYNAnswerIDComboBox.SelectedValue = Nothing
                    .OtherAccountCriteriaYNAnswerIDComboBox.SelectedValue = Nothing
                    .OtherAccountMedicalYNAnswerIDComboBox.SelectedValue = Nothing
                    .OtherFBARAccountTypeNameTextBox.Value = Nothing
                    .PensionContributionTypeIDComboBox.SelectedValue = Nothing
                    .PensionTypeIDComboBox.SelectedValue = Nothing
                    .SignatureAuthorityFirstNameTextBox.Value = Nothing
                    .SignatureAuthorityNameTextBox.Value = Nothing
                    .SignatureAuthorityRefTextBox.Value = Nothing
                    .SignatureAuthorityRefTypeIDComboBox.SelectedValue = Nothing
                    .SignatureAuthorityRelationshipTextTextBox.Value = Nothing
                    .SIPCriteriaYNAnswerIDComboBox.SelectedValue = Nothing
                    .SIPTypeIDComboBox.SelectedValue = Nothing
                    .TSJTypeIDComboBox.SelectedValue = Nothing
                    .UKCashISAYNAnswerIDComboBox.SelectedValue = Nothing
                    .UKContractBasedGroupPensionYNAnswerIDComboBox.SelectedValue = Nothing
                    .USDHighestPeakBalanceTextBox.Value = Nothing
                    .USDYearEndBalanceTextBox.Value = Nothing
                    .YearEndBalanceTextBox.Value = Nothing
                    ' These three flags are reset to False rather than Nothing. Their later reads
                    ' use GetValueOrDefault, which would treat both the same way.
                    .InclSpouse_IsNo = False
                    .IsJointAccountWithOthers = False
                    .IsSignatureAuthority = False
                    .BranchFullAddressTextBox.Value = Nothing
                    .FBARAccountTypeIDComboBox.SelectedValue = Nothing
                    .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue = Nothing

                    ' A spawn id of Nothing makes the screen open as a new record. Every "If
                    ' .TaxFBARID.HasValue" branch below is then skipped, and the derived-value
                    ' branches run instead.
                    .TaxFBARID = _cfg.SpawnParameters.TaxFBARID
                End If

                ' Must run before any read of SCREENDATA.CacheItem below. Exceptions from the load
                ' are not caught here and leave the method at this point.
                LoadScreenData()
                ' Checked right after loading. When set, the method returns before any lookup list
                ' is filled or any value is assigned, and lowers the suppression flag first so it
                ' is not left raised.
                If _cfg.IsAbortAndClose Then
                    Settings.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Scalar ids and flags that have no control are copied from the row only for an
                ' existing record. For a new record they keep whatever the reset or an earlier
                ' refresh left.
                If .TaxFBARID.HasValue Then .BranchAddressID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.BRANCHADDRESSID, True)
                If .TaxFBARID.HasValue Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxFBAR.Fields.HASPROFORMADATA, True)
                If .TaxFBARID.HasValue Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.TAXRETURNID, True)
                ' A new record takes its parent tax return id from the spawn parameters on first
                ' open only. On later refreshes of an unsaved record, the id already in Fields is
                ' kept.
                If (Not .TaxFBARID.HasValue) AndAlso (Not _cfg.IsInitialised) Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                If .TaxFBARID.HasValue Then .AccountCashAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxFBAR.Fields.ACCOUNTCASHAMT, True)

                ' Each lookup combo follows the same four steps. Fetch the list into its own
                ' SCREENDATA slot. Throw if the fetch failed. Initialize the combo with the value
                ' and display columns. Then, for an existing record, select the stored id.
                ' Initialize has to come before the selection, because the selected id is matched
                ' against the items just loaded.
                SCREENDATA.AccountCurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, False, Nothing)
                If Not SCREENDATA.AccountCurrencyIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.AccountCurrencyIDComboBox_CACHEITEM, False, False)
                .AccountCurrencyIDComboBox.Initialize(SCREENDATA.AccountCurrencyIDComboBox_CACHEITEM.Data, Silos.Currency.Fields.CURRENCYID, Silos.Currency.Fields.CURRENCYCODE)
                If .TaxFBARID.HasValue Then .AccountCurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.ACCOUNTCURRENCYID, True)

                ' The yes/no lists are fetched separately for each combo, each into its own slot.
                ' This one passes True as the third argument, like every other yes/no combo except
                ' AccountIncludesShares.
                SCREENDATA.AccountHoldsYearEndCashYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.AccountHoldsYearEndCashYNAnswerIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.AccountHoldsYearEndCashYNAnswerIDComboBox_CACHEITEM, False, False)
                .AccountHoldsYearEndCashYNAnswerIDComboBox.Initialize(SCREENDATA.AccountHoldsYearEndCashYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxFBARID.HasValue Then .AccountHoldsYearEndCashYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.ACCOUNTHOLDSYEARENDCASHYNANSWERID, True)

                ' The only yes/no list fetched with False as the third argument. The other ten
                ' yes/no combos all pass True.
                SCREENDATA.AccountIncludesSharesYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, False, Nothing)
                If Not SCREENDATA.AccountIncludesSharesYNAnswerIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.AccountIncludesSharesYNAnswerIDComboBox_CACHEITEM, False, False)
                .AccountIncludesSharesYNAnswerIDComboBox.Initialize(SCREENDATA.AccountIncludesSharesYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxFBARID.HasValue Then .AccountIncludesSharesYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.ACCOUNTINCLUDESSHARESYNANSWERID, True)

                ' The ownership type selected here drives three later steps: the joint-account
                ' flag, the signature-authority flag, and the filtered FBAR account type list.
                SCREENDATA.AccountOwnershipTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.AccountOwnershipType.Get(Nothing, Nothing)
                If Not SCREENDATA.AccountOwnershipTypeIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.AccountOwnershipTypeIDComboBox_CACHEITEM, False, False)
                .AccountOwnershipTypeIDComboBox.Initialize(SCREENDATA.AccountOwnershipTypeIDComboBox_CACHEITEM.Data, Silos.AccountOwnershipType.Fields.ACCOUNTOWNERSHIPTYPEID, Silos.AccountOwnershipType.Fields.ACCOUNTOWNERSHIPTYPENAME)
                If .TaxFBARID.HasValue Then .AccountOwnershipTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.ACCOUNTOWNERSHIPTYPEID, True)

                If .TaxFBARID.HasValue Then .AccountRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxFBAR.Fields.ACCOUNTREF, True)

                If .TaxFBARID.HasValue Then .BankNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxFBAR.Fields.BANKNAME, True)

                SCREENDATA.CanadianRESPThresholdYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.CanadianRESPThresholdYNAnswerIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.CanadianRESPThresholdYNAnswerIDComboBox_CACHEITEM, False, False)
                .CanadianRESPThresholdYNAnswerIDComboBox.Initialize(SCREENDATA.CanadianRESPThresholdYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxFBARID.HasValue Then .CanadianRESPThresholdYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.CANADIANRESPTHRESHOLDYNANSWERID, True)

                SCREENDATA.CanadianTFSATypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.CanadianTFSAType.Get(Nothing, Nothing)
                If Not SCREENDATA.CanadianTFSATypeIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.CanadianTFSATypeIDComboBox_CACHEITEM, False, False)
                .CanadianTFSATypeIDComboBox.Initialize(SCREENDATA.CanadianTFSATypeIDComboBox_CACHEITEM.Data, Silos.CanadianTFSAType.Fields.CANADIANTFSATYPEID, Silos.CanadianTFSAType.Fields.CANADIANTFSATYPENAME)
                If .TaxFBARID.HasValue Then .CanadianTFSATypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.CANADIANTFSATYPEID, True)

                If .TaxFBARID.HasValue Then .CloseDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TaxFBAR.Fields.CLOSEDATE, True)

                SCREENDATA.ClosedThisYearYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.ClosedThisYearYNAnswerIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.ClosedThisYearYNAnswerIDComboBox_CACHEITEM, False, False)
                .ClosedThisYearYNAnswerIDComboBox.Initialize(SCREENDATA.ClosedThisYearYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxFBARID.HasValue Then .ClosedThisYearYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.CLOSEDTHISYEARYNANSWERID, True)

                ' The country selected here filters the tax-preferred savings account type list
                ' that is built near the end of this method.
                SCREENDATA.CountryIDComboBox_CACHEITEM = RENNONOR.DataLayer.Country.Get(Nothing, False, True, False, Nothing)
                If Not SCREENDATA.CountryIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.CountryIDComboBox_CACHEITEM, False, False)
                .CountryIDComboBox.Initialize(SCREENDATA.CountryIDComboBox_CACHEITEM.Data, Silos.Country.Fields.COUNTRYID, Silos.Country.Fields.COUNTRYNAME)
                If .TaxFBARID.HasValue Then .CountryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.COUNTRYID, True)

                ' Runs only for a new record whose country combo already holds a value after
                ' Initialize, because no stored country is assigned on this path. The custom
                ' method receives the country combo as its argument.
                If (Not .TaxFBARID.HasValue) AndAlso .CountryIDComboBox.SelectedValue.HasValue Then
                    ' The result is stored on the configuration and is overwritten by the second
                    ' custom-method call further down. Only the latest result stays available
                    ' there.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateTaxPreferredSavingsAccountTypeID(.CountryIDComboBox, Nothing)
                    ' A message from the custom method is shown in an OK box straight away, while
                    ' events are still suppressed. It does not stop the refresh.
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If

                SCREENDATA.EarntInterestIncomeYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.EarntInterestIncomeYNAnswerIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.EarntInterestIncomeYNAnswerIDComboBox_CACHEITEM, False, False)
                .EarntInterestIncomeYNAnswerIDComboBox.Initialize(SCREENDATA.EarntInterestIncomeYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxFBARID.HasValue Then .EarntInterestIncomeYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.EARNTINTERESTINCOMEYNANSWERID, True)

                If .TaxFBARID.HasValue Then .HighestPeakBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxFBAR.Fields.HIGHESTPEAKBALANCE, True)

                If .TaxFBARID.HasValue Then .JointAccountHolderRelationshipTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxFBAR.Fields.JOINTACCOUNTHOLDERRELATIONSHIPTEXT, True)

                If .TaxFBARID.HasValue Then .JointAccountHolderTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxFBAR.Fields.JOINTACCOUNTHOLDERTEXT, True)

                SCREENDATA.LifeInsuranceTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.LifeInsuranceType.Get(Nothing, Nothing)
                If Not SCREENDATA.LifeInsuranceTypeIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.LifeInsuranceTypeIDComboBox_CACHEITEM, False, False)
                .LifeInsuranceTypeIDComboBox.Initialize(SCREENDATA.LifeInsuranceTypeIDComboBox_CACHEITEM.Data, Silos.LifeInsuranceType.Fields.LIFEINSURANCETYPEID, Silos.LifeInsuranceType.Fields.LIFEINSURANCETYPENAME)
                If .TaxFBARID.HasValue Then .LifeInsuranceTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.LIFEINSURANCETYPEID, True)

                If .TaxFBARID.HasValue Then .OpenDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TaxFBAR.Fields.OPENDATE, True)

                SCREENDATA.OpenedThisYearYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.OpenedThisYearYNAnswerIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.OpenedThisYearYNAnswerIDComboBox_CACHEITEM, False, False)
                .OpenedThisYearYNAnswerIDComboBox.Initialize(SCREENDATA.OpenedThisYearYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxFBARID.HasValue Then .OpenedThisYearYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.OPENEDTHISYEARYNANSWERID, True)

                SCREENDATA.OtherAccountCriteriaYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.OtherAccountCriteriaYNAnswerIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.OtherAccountCriteriaYNAnswerIDComboBox_CACHEITEM, False, False)
                .OtherAccountCriteriaYNAnswerIDComboBox.Initialize(SCREENDATA.OtherAccountCriteriaYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxFBARID.HasValue Then .OtherAccountCriteriaYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.OTHERACCOUNTCRITERIAYNANSWERID, True)

                SCREENDATA.OtherAccountMedicalYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.OtherAccountMedicalYNAnswerIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.OtherAccountMedicalYNAnswerIDComboBox_CACHEITEM, False, False)
                .OtherAccountMedicalYNAnswerIDComboBox.Initialize(SCREENDATA.OtherAccountMedicalYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxFBARID.HasValue Then .OtherAccountMedicalYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.OTHERACCOUNTMEDICALYNANSWERID, True)

                If .TaxFBARID.HasValue Then .OtherFBARAccountTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxFBAR.Fields.OTHERFBARACCOUNTTYPENAME, True)

                SCREENDATA.PensionContributionTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.PensionContributionType.Get(Nothing, Nothing)
                If Not SCREENDATA.PensionContributionTypeIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.PensionContributionTypeIDComboBox_CACHEITEM, False, False)
                .PensionContributionTypeIDComboBox.Initialize(SCREENDATA.PensionContributionTypeIDComboBox_CACHEITEM.Data, Silos.PensionContributionType.Fields.PENSIONCONTRIBUTIONTYPEID, Silos.PensionContributionType.Fields.PENSIONCONTRIBUTIONTYPENAME)
                If .TaxFBARID.HasValue Then .PensionContributionTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.PENSIONCONTRIBUTIONTYPEID, True)

                SCREENDATA.PensionTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.PensionType.Get(Nothing, Nothing)
                If Not SCREENDATA.PensionTypeIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.PensionTypeIDComboBox_CACHEITEM, False, False)
                .PensionTypeIDComboBox.Initialize(SCREENDATA.PensionTypeIDComboBox_CACHEITEM.Data, Silos.PensionType.Fields.PENSIONTYPEID, Silos.PensionType.Fields.PENSIONTYPENAME)
                If .TaxFBARID.HasValue Then .PensionTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.PENSIONTYPEID, True)

                If .TaxFBARID.HasValue Then .SignatureAuthorityFirstNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxFBAR.Fields.SIGNATUREAUTHORITYFIRSTNAME, True)

                If .TaxFBARID.HasValue Then .SignatureAuthorityNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxFBAR.Fields.SIGNATUREAUTHORITYNAME, True)

                If .TaxFBARID.HasValue Then .SignatureAuthorityRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxFBAR.Fields.SIGNATUREAUTHORITYREF, True)

                SCREENDATA.SignatureAuthorityRefTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.SignatureAuthorityRefType.Get(Nothing, Nothing)
                If Not SCREENDATA.SignatureAuthorityRefTypeIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.SignatureAuthorityRefTypeIDComboBox_CACHEITEM, False, False)
                .SignatureAuthorityRefTypeIDComboBox.Initialize(SCREENDATA.SignatureAuthorityRefTypeIDComboBox_CACHEITEM.Data, Silos.SignatureAuthorityRefType.Fields.SIGNATUREAUTHORITYREFTYPEID, Silos.SignatureAuthorityRefType.Fields.SIGNATUREAUTHORITYREFTYPENAME)
                If .TaxFBARID.HasValue Then .SignatureAuthorityRefTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.SIGNATUREAUTHORITYREFTYPEID, True)

                If .TaxFBARID.HasValue Then .SignatureAuthorityRelationshipTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxFBAR.Fields.SIGNATUREAUTHORITYRELATIONSHIPTEXT, True)

                SCREENDATA.SIPCriteriaYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.SIPCriteriaYNAnswerIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.SIPCriteriaYNAnswerIDComboBox_CACHEITEM, False, False)
                .SIPCriteriaYNAnswerIDComboBox.Initialize(SCREENDATA.SIPCriteriaYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxFBARID.HasValue Then .SIPCriteriaYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.SIPCRITERIAYNANSWERID, True)

                SCREENDATA.SIPTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.SIPType.Get(Nothing, Nothing)
                If Not SCREENDATA.SIPTypeIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.SIPTypeIDComboBox_CACHEITEM, False, False)
                .SIPTypeIDComboBox.Initialize(SCREENDATA.SIPTypeIDComboBox_CACHEITEM.Data, Silos.SIPType.Fields.SIPTYPEID, Silos.SIPType.Fields.SIPTYPENAME)
                If .TaxFBARID.HasValue Then .SIPTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.SIPTYPEID, True)

                SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(Nothing, False, Nothing)
                If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM, False, False)
                .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, Silos.TSJType.Fields.TSJTYPEID, Silos.TSJType.Fields.TSJTYPENAME)
                If .TaxFBARID.HasValue Then .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.TSJTYPEID, True)

                SCREENDATA.UKCashISAYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.UKCashISAYNAnswerIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.UKCashISAYNAnswerIDComboBox_CACHEITEM, False, False)
                .UKCashISAYNAnswerIDComboBox.Initialize(SCREENDATA.UKCashISAYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxFBARID.HasValue Then .UKCashISAYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.UKCASHISAYNANSWERID, True)

                SCREENDATA.UKContractBasedGroupPensionYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SCREENDATA.UKContractBasedGroupPensionYNAnswerIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.UKContractBasedGroupPensionYNAnswerIDComboBox_CACHEITEM, False, False)
                .UKContractBasedGroupPensionYNAnswerIDComboBox.Initialize(SCREENDATA.UKContractBasedGroupPensionYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxFBARID.HasValue Then .UKContractBasedGroupPensionYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.UKCONTRACTBASEDGROUPPENSIONYNANSWERID, True)

                If .TaxFBARID.HasValue Then .USDHighestPeakBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxFBAR.Fields.USDHIGHESTPEAKBALANCE, True)

                If .TaxFBARID.HasValue Then .USDYearEndBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxFBAR.Fields.USDYEARENDBALANCE, True)

                If .TaxFBARID.HasValue Then .YearEndBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxFBAR.Fields.YEARENDBALANCE, True)

                ' The stored flag is used for an existing record. Because GetSingleValue is asked
                ' for a plain Boolean here, the field gets a definite True or False.
                If .TaxFBARID.HasValue Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxFBAR.Fields.INCLSPOUSE_ISNO, True)

                ' For a new record linked to a tax return, the flag is copied from that return's
                ' row. With no tax return id the flag keeps its reset value of False.
                If (Not .TaxFBARID.HasValue) AndAlso (.TaxReturnID.HasValue) Then .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)

                ' The joint and signature flags come from the record itself when one exists.
                ' Otherwise they come from the selected ownership type row, as in the next line.
                If .TaxFBARID.HasValue Then .IsJointAccountWithOthers = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxFBAR.Fields.ISJOINTACCOUNTWITHOTHERS, True)

                ' On a new record this looks up the chosen ownership type by its id and copies its
                ' joint-account flag. If no ownership type is selected, the flag is left as it
                ' was.
                If (Not .TaxFBARID.HasValue) AndAlso (.AccountOwnershipTypeIDComboBox.SelectedValue.HasValue) Then .IsJointAccountWithOthers = RENNONOR.DataLayer.AccountOwnershipType.Get(.AccountOwnershipTypeIDComboBox.SelectedValue, Nothing).GetSingleValue(Of Boolean)(Silos.AccountOwnershipType.Fields.ISJOINTACCOUNTWITHOTHERS, True)

                ' A trailing asterisk marks the two joint-holder fields as required when the flag
                ' is True. GetValueOrDefault treats Nothing as False. For example, an ownership
                ' type row with ISJOINTACCOUNTWITHOTHERS = True gives "Joint Account Holder Names:
                ' *", and False or Nothing gives the caption without the asterisk.
                If .IsJointAccountWithOthers.GetValueOrDefault Then
                    .JointAccountHolderRelationshipTextTextBox_Label.Caption = "Joint Account Holder Relationship: *"
                Else
                    .JointAccountHolderRelationshipTextTextBox_Label.Caption = "Joint Account Holder Relationship: "
                End If
                If .IsJointAccountWithOthers.GetValueOrDefault Then
                    .JointAccountHolderTextTextBox_Label.Caption = "Joint Account Holder Names: *"
                Else
                    .JointAccountHolderTextTextBox_Label.Caption = "Joint Account Holder Names: "
                End If

                ' Same pattern as the joint flag: the record's own value for an existing record,
                ' the ownership type's value for a new one.
                If .TaxFBARID.HasValue Then .IsSignatureAuthority = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxFBAR.Fields.ISSIGNATUREAUTHORITY, True)

                If (Not .TaxFBARID.HasValue) AndAlso (.AccountOwnershipTypeIDComboBox.SelectedValue.HasValue) Then .IsSignatureAuthority = RENNONOR.DataLayer.AccountOwnershipType.Get(.AccountOwnershipTypeIDComboBox.SelectedValue, Nothing).GetSingleValue(Of Boolean)(Silos.AccountOwnershipType.Fields.ISSIGNATUREAUTHORITY, True)

                ' Five signature-authority captions get the required-field asterisk together, all
                ' from the same flag. A change to this flag's source changes all five labels at
                ' once.
                If .IsSignatureAuthority.GetValueOrDefault Then
                    .SignatureAuthorityFirstNameTextBox_Label.Caption = "Signature Authority First Name: *"
                Else
                    .SignatureAuthorityFirstNameTextBox_Label.Caption = "Signature Authority First Name: "
                End If
                If .IsSignatureAuthority.GetValueOrDefault Then
                    .SignatureAuthorityNameTextBox_Label.Caption = "Signature Authority Last Name / Organization: *"
                Else
                    .SignatureAuthorityNameTextBox_Label.Caption = "Signature Authority Last Name / Organization: "
                End If
                If .IsSignatureAuthority.GetValueOrDefault Then
                    .SignatureAuthorityRefTextBox_Label.Caption = "Signature Authority SSN or EIN: *"
                Else
                    .SignatureAuthorityRefTextBox_Label.Caption = "Signature Authority SSN or EIN: "
                End If
                If .IsSignatureAuthority.GetValueOrDefault Then
                    .SignatureAuthorityRefTypeIDComboBox_Label.Caption = "Signature Authority Ref Type: *"
                Else
                    .SignatureAuthorityRefTypeIDComboBox_Label.Caption = "Signature Authority Ref Type: "
                End If
                If .IsSignatureAuthority.GetValueOrDefault Then
                    .SignatureAuthorityRelationshipTextTextBox_Label.Caption = "Signature Authority Relationship: *"
                Else
                    .SignatureAuthorityRelationshipTextTextBox_Label.Caption = "Signature Authority Relationship: "
                End If

                ' The full address text is read from the record for an existing record. For a new
                ' record it is looked up from the branch address id in the next line.
                If .TaxFBARID.HasValue Then .BranchFullAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxFBAR.Fields.BRANCHFULLADDRESS, True)

                ' Runs only on an unsaved record that already has a branch address id. On first
                ' open that id was reset to Nothing and is not read from a row, so this branch
                ' depends on a value set by an earlier refresh or elsewhere on Fields.
                If (Not .TaxFBARID.HasValue) AndAlso (.BranchAddressID.HasValue) Then .BranchFullAddressTextBox.Value = RENNONOR.DataLayer.Address.Get(.BranchAddressID, Nothing).GetSingleValue(Of String)(Silos.Address.Fields.FULLADDRESS, True)
                ' The FBAR account type list depends on the ownership type. With a selection, the
                ' combo gets Write dependency permission and a list filtered by that ownership
                ' type id. Without one, it is set to Blank and its list is not reloaded.
                If .AccountOwnershipTypeIDComboBox.SelectedValue.HasValue Then
                    .FBARAccountTypeIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Write
                    SCREENDATA.FBARAccountTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.FBARAccountType.Get(Nothing, .AccountOwnershipTypeIDComboBox.SelectedValue, Nothing)
                    If Not SCREENDATA.FBARAccountTypeIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.FBARAccountTypeIDComboBox_CACHEITEM, False, False)
                    .FBARAccountTypeIDComboBox.Initialize(SCREENDATA.FBARAccountTypeIDComboBox_CACHEITEM.Data, Silos.FBARAccountType.Fields.FBARACCOUNTTYPEID, Silos.FBARAccountType.Fields.FBARACCOUNTTYPENAME)
                Else
                    .FBARAccountTypeIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Blank
                End If

                ' Set after the filtered list is built, so the stored id is matched against the
                ' account types allowed for the chosen ownership type.
                If .TaxFBARID.HasValue Then .FBARAccountTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.FBARACCOUNTTYPEID, True)

                ' The second custom-method call, made with the FBAR account type combo on a new
                ' record. It replaces the result stored by the country call above.
                If (Not .TaxFBARID.HasValue) AndAlso (.FBARAccountTypeIDComboBox.SelectedValue.HasValue) Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateTaxPreferredSavingsAccountTypeID(.FBARAccountTypeIDComboBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
                ' Same dependency pattern as the FBAR account type list, here keyed on the
                ' country. The custom-method call made for the country above runs before this list
                ' is rebuilt.
                If .CountryIDComboBox.SelectedValue.HasValue Then
                    .TaxPreferredSavingsAccountTypeIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Write
                    SCREENDATA.TaxPreferredSavingsAccountTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxPreferredSavingsAccountType.Get(Nothing, .CountryIDComboBox.SelectedValue, Nothing)
                    If Not SCREENDATA.TaxPreferredSavingsAccountTypeIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.TaxPreferredSavingsAccountTypeIDComboBox_CACHEITEM, False, False)
                    .TaxPreferredSavingsAccountTypeIDComboBox.Initialize(SCREENDATA.TaxPreferredSavingsAccountTypeIDComboBox_CACHEITEM.Data, Silos.TaxPreferredSavingsAccountType.Fields.TAXPREFERREDSAVINGSACCOUNTTYPEID, Silos.TaxPreferredSavingsAccountType.Fields.TAXPREFERREDSAVINGSACCOUNTTYPENAME)
                Else
                    .TaxPreferredSavingsAccountTypeIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Blank
                End If

                ' Set last, after the country-filtered list exists. The stored id can only be
                ' matched when the country filter still includes it.
                If .TaxFBARID.HasValue Then .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxFBAR.Fields.TAXPREFERREDSAVINGSACCOUNTTYPEID, True)

                ' Events are re-enabled and the dirty flag is cleared only after every control is
                ' filled. Values assigned during loading therefore never leave the screen marked
                ' as changed.
                Settings.IsSuppressEvents = False
                IsDirty = False
            End With
        End Sub

        ''' <summary>
        ''' Copies the current dates into InitialValue for the two date pickers only; no other
        ''' control gets a baseline here. When called after RefreshControls, the baseline is the
        ''' dates just loaded from the record.
        ''' </summary>
        Public Sub SetControlInitialValues()
            With _cfg.Fields
                .CloseDateDatePicker.InitialValue = .CloseDateDatePicker.Value
                .OpenDateDatePicker.InitialValue = .OpenDateDatePicker.Value

            End With
        End Sub


        ''' <summary>
        ''' Checks three amounts against their text boxes' MinValue. Empty values are skipped. All
        ''' failures are gathered and shown together in one OK box, one line each. For example, with
        ''' a MinValue of 0, an Account Cash Amt of -5 adds "* Account Cash Amt is less than the
        ''' minimum value (0)" and the function returns False. Only these three amounts are checked;
        ''' the USD balances are not.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            Dim errmsgs As List(Of String) = New List(Of String)

            With _cfg.Fields
                If .AccountCashAmtTextBox.Value IsNot Nothing AndAlso .AccountCashAmtTextBox.Value < .AccountCashAmtTextBox.MinValue Then errmsgs.Add($"* Account Cash Amt is less than the minimum value ({ .AccountCashAmtTextBox.MinValue})")
                If .HighestPeakBalanceTextBox.Value IsNot Nothing AndAlso .HighestPeakBalanceTextBox.Value < .HighestPeakBalanceTextBox.MinValue Then errmsgs.Add($"* Highest Peak Balance is less than the minimum value ({ .HighestPeakBalanceTextBox.MinValue})")
                If .YearEndBalanceTextBox.Value IsNot Nothing AndAlso .YearEndBalanceTextBox.Value < .YearEndBalanceTextBox.MinValue Then errmsgs.Add($"* Year End Balance is less than the minimum value ({ .YearEndBalanceTextBox.MinValue})")
                If errmsgs.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errmsgs), False)
            End With
            ' Returns through the function name: True only when no message was added.
            Main_PreSave = (errmsgs.Count = 0)

        End Function

        ''' <summary>
        ''' Sends every editable value to the data layer in one call and reports the outcome. It
        ''' returns RV.Success and does no validation of its own, so callers wanting the minimum
        ''' checks call Main_PreSave first.
        ''' </summary>
        Public Function Main_Save() As Boolean
            With _cfg.Fields
                ' The arguments are positional, so their order must match the data layer's Save
                ' signature exactly. A Nothing id asks for a new row. Values that are only shown
                ' or derived, such as HasProformaData, the spouse, joint and signature flags, the
                ' USD balances and the branch full address, are not passed.
                Dim RV As DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxFBAR.Save(
                    .TaxFBARID,
                    .TaxReturnID,
                    .TSJTypeIDComboBox.SelectedValue,
                    .BankNameTextBox.Value,
                    .CountryIDComboBox.SelectedValue,
                    .AccountRefTextBox.Value,
                    .BranchAddressID,
                    .AccountCurrencyIDComboBox.SelectedValue,
                    .AccountOwnershipTypeIDComboBox.SelectedValue,
                    .SignatureAuthorityFirstNameTextBox.Value,
                    .SignatureAuthorityNameTextBox.Value,
                    .SignatureAuthorityRelationshipTextTextBox.Value,
                    .SignatureAuthorityRefTypeIDComboBox.SelectedValue,
                    .SignatureAuthorityRefTextBox.Value,
                    .JointAccountHolderTextTextBox.Value,
                    .JointAccountHolderRelationshipTextTextBox.Value,
                    .FBARAccountTypeIDComboBox.SelectedValue,
                    .OtherFBARAccountTypeNameTextBox.Value,
                    .PensionTypeIDComboBox.SelectedValue,
                    .PensionContributionTypeIDComboBox.SelectedValue,
                    .UKContractBasedGroupPensionYNAnswerIDComboBox.SelectedValue,
                    .SIPTypeIDComboBox.SelectedValue,
                    .SIPCriteriaYNAnswerIDComboBox.SelectedValue,
                    .LifeInsuranceTypeIDComboBox.SelectedValue,
                    .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue,
                    .CanadianTFSATypeIDComboBox.SelectedValue,
                    .CanadianRESPThresholdYNAnswerIDComboBox.SelectedValue,
                    .UKCashISAYNAnswerIDComboBox.SelectedValue,
                    .OtherAccountMedicalYNAnswerIDComboBox.SelectedValue,
                    .OtherAccountCriteriaYNAnswerIDComboBox.SelectedValue,
                    .AccountHoldsYearEndCashYNAnswerIDComboBox.SelectedValue,
                    .AccountCashAmtTextBox.Value,
                    .AccountIncludesSharesYNAnswerIDComboBox.SelectedValue,
                    .HighestPeakBalanceTextBox.Value,
                    .YearEndBalanceTextBox.Value,
                    .OpenedThisYearYNAnswerIDComboBox.SelectedValue,
                    .OpenDateDatePicker.Value,
                    .ClosedThisYearYNAnswerIDComboBox.SelectedValue,
                    .CloseDateDatePicker.Value,
                    .EarntInterestIncomeYNAnswerIDComboBox.SelectedValue,
                    Nothing,
                    Nothing
                )
                ' The return value is assigned before either branch, so the caller gets False
                ' whenever the data layer reports failure, including validation failures.
                Main_Save = RV.Success
                If RV.Success Then
                    ' Storing the returned id turns a new record into an existing one. The next
                    ' RefreshControls then reloads it from the database instead of clearing the
                    ' screen.
                    .TaxFBARID = RV.ReturnValue
                    IsDirty = False
                Else
                    ' Only failures that are not validation failures are logged. Every failure is
                    ' shown to the user, with the message built by UserErrorMessage.
                    If RV.IsNotValidation Then MainForm.LogScreenProcResultError(RV)
                    MessageBoxHelper.ShowOK(RV.UserErrorMessage(Nothing, Nothing), False)
                End If
                ' Copied on success and on failure alike, so the configuration always reflects the
                ' latest save attempt.
                _cfg.HasRowVersionValidation = RV.HasRowVersionValidation
            End With
        End Function

        ''' <summary>
        ''' Deletes the row for the current TaxFBARID and returns True on success. On success it
        ''' leaves TaxFBARID, IsDirty and the controls as they are. On failure it logs
        ''' non-validation errors and shows the user message, as Main_Save does.
        ''' </summary>
        Public Function Delete() As Boolean
            With _cfg.Fields
                ' The id is passed as it stands; the shown code does not guard against a Nothing
                ' id before this call.
                Dim RV As DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxFBAR.Delete(.TaxFBARID, Nothing, Nothing)
                If RV.Success Then
                    Delete = True
                Else
                    If RV.IsNotValidation Then MainForm.LogScreenProcResultError(RV)
                    MessageBoxHelper.ShowOK(RV.UserErrorMessage(Nothing, Nothing), False)
                    Delete = False
                End If
            End With
        End Function

    End Class
End Namespace
