' Moves one capital-gain property record between the data layer and the editor controls held in
' _cfg.Fields, and tracks whether the screen has unsaved changes. RefreshControls calls
' LoadScreenData to cache the stored row, fills every lookup combo, and then either copies the
' row's values into the controls or, for a new record, derives flags from the parent tax return
' and the property address. Main_PreSave checks numeric minimums and returns False when any fail,
' so it can gate Main_Save. Main_Save writes every control value back and keeps the returned ID.
' Delete removes the record by that same ID.
Option Explicit On

Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.Address
Imports TELRAREL.Common.DAL.Silos.YNAnswer
Imports TELRAREL.Common.DAL.Silos.Currency
Imports TELRAREL.Common.Reporting
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxCapitalGainProperty.Editor.SCREENDATA
Imports TELRAREL.Main.Screens.TaxCapitalGainProperty.Editor.Screen.Constants
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Classes
Imports RalnoRo.WinForms.Custom.Classes
Imports TELRAREL.Common.Constants

Namespace TaxCapitalGainProperty.Editor

    Public Class DataBinder

        ''' <summary>
        ''' Shared with the rest of the editor: Fields holds the controls and record flags, and it
        ''' also supplies the spawn parameters, custom methods and the abort and row-version state
        ''' read or written here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration 'Our configuration settings

        ''' <summary>
        ''' Backing field for IsDirty. It is cleared after each full refresh and after a successful
        ''' save; nothing in this class sets it to True.
        ''' </summary>
        Private _IsDirty As Boolean = False

        Public Property IsDirty As Boolean
            Get
                Return _IsDirty
            End Get
            Set(ByVal value As Boolean)
                _IsDirty = value
            End Set
        End Property

        'Constructor
        Public Sub New(ByVal configuration As Configuration)
            'Save configuration 
            _cfg = configuration
            ' A new binder starts with no unsaved changes, before any data has been bound.
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Fills CacheItem with the stored row when Fields.TaxCapitalGainPropertyID is set.
        ''' Otherwise it sets CacheItem to Nothing, so every later read of CacheItem in
        ''' RefreshControls is guarded by the same ID check.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                'If we are viewing an existing TaxCapitalGainProperty then try to load it
                If .TaxCapitalGainPropertyID IsNot Nothing Then
                    'Load the data
                    Dim LoadedItem = RENNONOR.DataLayer.TaxCapitalGainProperty.Get(.TaxCapitalGainPropertyID, Nothing)
                    ' A failed call and a result that is not exactly one row both throw
                    ' ScreenDataException. They differ only in the second constructor argument,
                    ' True for the not-single-row case, and no partial row is ever cached.
                    If Not LoadedItem.Success Then
                        'The load failed
                        Throw New ScreenDataException(LoadedItem, False, False)
                    ElseIf Not LoadedItem.IsSingleRow Then
                        Throw New ScreenDataException(LoadedItem, True, False)
                    End If
                    ' Kept only after both checks pass, so RefreshControls can read single values
                    ' from it without checking again.
                    CacheItem = LoadedItem
                Else
                    CacheItem = Nothing
                End If 'If .TaxCapitalGainPropertyID IsNot Nothing Then
            End With 'Screen Fields
        End Sub

        'Update the "On Screen Controls" from the Fields
        Public Sub RefreshControls()
            ' Event suppression is switched on around all control assignments and is switched off
            ' again on every exit path: normal completion, the abort exit and the Catch block.
            With _cfg.Fields
                'were we already displayed?
                WFSV.IsSuppressEvents = True
                Try
                ' Defaults are applied only on the first refresh. Later refreshes keep whatever
                ' the controls already hold, so a new record's user-entered values survive a
                ' refresh and feed the derived-flag lookups below.
                If Not _cfg.IsInitialised Then
                    'initialised defaults here
                    .PropertyAddressID = Nothing
                    .TaxCapitalGainPropertyID = Nothing
                    .TaxReturnID = Nothing
                    .CurrencyIDComboBox.SelectedValue = Nothing
                    .EverRentedYNAnswerIDComboBox.SelectedValue = Nothing
                    .HomeExclusionYNAnswerIDComboBox.SelectedValue = Nothing
                    .IsOwned2YearsCheckBox.IsChecked = False
                    .MortgageLastNegotiatedDateDatePicker.Value = Nothing
                    .MortgageOriginationDateDatePicker.Value = Nothing
                    .NoOfRentalDaysTextBox.Value = Nothing
                    .OtherSaleYNAnswerIDComboBox.SelectedValue = Nothing
                    .PrimaryResidenceYNAnswerIDComboBox.SelectedValue = Nothing
                    .PropertyImprovementYNAnswerIDComboBox.SelectedValue = Nothing
                    .PurchaseDateDatePicker.Value = Nothing
                    .PurchasePriceTextBox.Value = Nothing
                    .SaleDateDatePicker.Value = Nothing
                    .SaleExpenseAmtTextBox.Value = Nothing
                    .SaleExpenseTextTextBox.Value = Nothing
                    .SalePriceTextBox.Value = Nothing
                    .SettlementAmtTextBox.Value = Nothing
                    .SettlementCurrencyIDComboBox.SelectedValue = Nothing
                    .SettlementDateDatePicker.Value = Nothing
                    .SettlementYNAnswerIDComboBox.SelectedValue = Nothing
                    .TSJTypeIDComboBox.SelectedValue = Nothing

                    ' These derived flags drive label captions and are saved as part of the
                    ' record. They are reset here so a new record starts with all of them False
                    ' until the lookups below set them.
                    .InclSpouse_IsNo = False
                    .IsUS = False
                    .IsVersion2OrGreater = False
                    .Settlement_IsYes = False
                    .TaxReturnStatusID_IsFinal = False

                    .VersionNo = Nothing

                    .PropertyFullAddressTextBox.Value = Nothing

                    ' The ID is cleared above and then taken from the spawn parameters. This
                    ' decides whether the screen binds an existing record (ID present) or starts a
                    ' new one (ID Nothing) in everything that follows.
                    .TaxCapitalGainPropertyID = _cfg.SpawnParameters.TaxCapitalGainPropertyID
                End If 'If not .IsInitialised Then


                'Load the data; If an error occurred then return
                LoadScreenData()
                ' Checked right after the load. If the abort flag is set, the method leaves before
                ' any control is bound, re-enabling events but leaving IsDirty untouched.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                '.************************************************************
                '.======> BEGIN Data Binding for ALL control populations
                '.************************************************************

                If .TaxCapitalGainPropertyID IsNot Nothing Then .PropertyAddressID = CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.PROPERTYADDRESSID, True)
                If .TaxCapitalGainPropertyID IsNot Nothing Then .TaxReturnID = CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.TAXRETURNID, True)
                ' A new record on its first refresh inherits the tax return from the spawn
                ' parameters. This ID later drives the InclSpouse_IsNo, IsVersion2OrGreater,
                ' TaxReturnStatusID_IsFinal and VersionNo lookups.
                If .TaxCapitalGainPropertyID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

                ' Each lookup list is fetched again on every refresh. A failed fetch throws, and
                ' the Catch block re-enables events before rethrowing, so no combo further down is
                ' initialised.
                CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, False, Nothing)
                If Not CurrencyIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(CurrencyIDComboBox_CACHEITEM, False, False)
                Else
                    ' The combo is given its list, the ID column as its value and the currency
                    ' code as its display text. The stored selection is applied only after the
                    ' list is loaded, so the value can match an item.
                    .CurrencyIDComboBox.Initialize(CurrencyIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Currency.Fields.CURRENCYID, Common.DAL.Silos.Currency.Fields.CURRENCYCODE)
                    If .TaxCapitalGainPropertyID IsNot Nothing Then .CurrencyIDComboBox.SelectedValue = CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.CURRENCYID, True)
                End If

                ' Each Yes/No combo gets its own fetch with identical arguments, so the five
                ' YNAnswer combos and the settlement one each hold a separate result rather than
                ' one shared list.
                EverRentedYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not EverRentedYNAnswerIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(EverRentedYNAnswerIDComboBox_CACHEITEM, False, False)
                Else
                    .EverRentedYNAnswerIDComboBox.Initialize(EverRentedYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
                    If .TaxCapitalGainPropertyID IsNot Nothing Then .EverRentedYNAnswerIDComboBox.SelectedValue = CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.EVERRENTEDYNANSWERID, True)
                End If

                HomeExclusionYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not HomeExclusionYNAnswerIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(HomeExclusionYNAnswerIDComboBox_CACHEITEM, False, False)
                Else
                    .HomeExclusionYNAnswerIDComboBox.Initialize(HomeExclusionYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
                    If .TaxCapitalGainPropertyID IsNot Nothing Then .HomeExclusionYNAnswerIDComboBox.SelectedValue = CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.HOMEEXCLUSIONYNANSWERID, True)
                End If

                ' The checkbox is read as a non-nullable Boolean from the cached row. For a new
                ' record it is forced to False only on the first refresh; on later refreshes the
                ' recalculation below may set it instead.
                If .TaxCapitalGainPropertyID IsNot Nothing Then .IsOwned2YearsCheckBox.IsChecked = CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.ISOWNED2YEARS, True)
                If .TaxCapitalGainPropertyID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsOwned2YearsCheckBox.IsChecked = False
                If .TaxCapitalGainPropertyID IsNot Nothing Then .MortgageLastNegotiatedDateDatePicker.Value = CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.MORTGAGELASTNEGOTIATEDDATE, True)
                If .TaxCapitalGainPropertyID IsNot Nothing Then .MortgageOriginationDateDatePicker.Value = CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.MORTGAGEORIGINATIONDATE, True)
                If .TaxCapitalGainPropertyID IsNot Nothing Then .NoOfRentalDaysTextBox.Value = CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.NOOFRENTALDAYS, True)

                OtherSaleYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not OtherSaleYNAnswerIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(OtherSaleYNAnswerIDComboBox_CACHEITEM, False, False)
                Else
                    .OtherSaleYNAnswerIDComboBox.Initialize(OtherSaleYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
                    If .TaxCapitalGainPropertyID IsNot Nothing Then .OtherSaleYNAnswerIDComboBox.SelectedValue = CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.OTHERSALEYNANSWERID, True)
                End If

                PrimaryResidenceYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not PrimaryResidenceYNAnswerIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(PrimaryResidenceYNAnswerIDComboBox_CACHEITEM, False, False)
                Else
                    .PrimaryResidenceYNAnswerIDComboBox.Initialize(PrimaryResidenceYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
                    If .TaxCapitalGainPropertyID IsNot Nothing Then .PrimaryResidenceYNAnswerIDComboBox.SelectedValue = CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.PRIMARYRESIDENCEYNANSWERID, True)
                End If

                PropertyImprovementYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not PropertyImprovementYNAnswerIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(PropertyImprovementYNAnswerIDComboBox_CACHEITEM, False, False)
                Else
                    .PropertyImprovementYNAnswerIDComboBox.Initialize(PropertyImprovementYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
                    If .TaxCapitalGainPropertyID IsNot Nothing Then .PropertyImprovementYNAnswerIDComboBox.SelectedValue = CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.PROPERTYIMPROVEMENTYNANSWERID, True)
                End If

                If .TaxCapitalGainPropertyID IsNot Nothing Then .PurchaseDateDatePicker.Value = CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.PURCHASEDATE, True)

                ' For a new record that already has a purchase date, CalcIsOwned2Years runs with
                ' that picker as its source. Any user message is shown, but binding carries on.
                ' This only happens on a later refresh, because the first refresh clears the date.
                If .TaxCapitalGainPropertyID Is Nothing AndAlso .PurchaseDateDatePicker.Value IsNot Nothing Then
                    'Perform post field update custom method
                    _cfg.CustomMethodResult = _cfg.CustomMethods.CalcIsOwned2Years(.PurchaseDateDatePicker, Nothing)

                    'Was there a problem?
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                End If 'If .TaxCapitalGainPropertyID Is Nothing
                If .TaxCapitalGainPropertyID IsNot Nothing Then .PurchasePriceTextBox.Value = CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.PURCHASEPRICE, True)
                If .TaxCapitalGainPropertyID IsNot Nothing Then .SaleDateDatePicker.Value = CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.SALEDATE, True)


                ' Same recalculation, triggered by the sale date. When both dates are set,
                ' CalcIsOwned2Years runs twice, and the result from the sale-date call is the one
                ' left in CustomMethodResult.
                If .TaxCapitalGainPropertyID Is Nothing AndAlso .SaleDateDatePicker.Value IsNot Nothing Then
                    'Perform post field update custom method
                    _cfg.CustomMethodResult = _cfg.CustomMethods.CalcIsOwned2Years(.SaleDateDatePicker, Nothing)

                    'Was there a problem?
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                End If 'If .TaxCapitalGainPropertyID Is Nothing 

                If .TaxCapitalGainPropertyID IsNot Nothing Then .SaleExpenseAmtTextBox.Value = CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.SALEEXPENSEAMT, True)
                If .TaxCapitalGainPropertyID IsNot Nothing Then .SaleExpenseTextTextBox.Value = CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.SALEEXPENSETEXT, True)
                If .TaxCapitalGainPropertyID IsNot Nothing Then .SalePriceTextBox.Value = CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.SALEPRICE, True)
                If .TaxCapitalGainPropertyID IsNot Nothing Then .SettlementAmtTextBox.Value = CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.SETTLEMENTAMT, True)

                ' The settlement currency combo gets its own currency fetch, separate from
                ' CurrencyIDComboBox, and it is bound the same way.
                SettlementCurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, False, Nothing)
                If Not SettlementCurrencyIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SettlementCurrencyIDComboBox_CACHEITEM, False, False)
                Else
                    .SettlementCurrencyIDComboBox.Initialize(SettlementCurrencyIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Currency.Fields.CURRENCYID, Common.DAL.Silos.Currency.Fields.CURRENCYCODE)
                    If .TaxCapitalGainPropertyID IsNot Nothing Then .SettlementCurrencyIDComboBox.SelectedValue = CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.SETTLEMENTCURRENCYID, True)
                End If

                If .TaxCapitalGainPropertyID IsNot Nothing Then .SettlementDateDatePicker.Value = CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.SETTLEMENTDATE, True)

                SettlementYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
                If Not SettlementYNAnswerIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SettlementYNAnswerIDComboBox_CACHEITEM, False, False)
                Else
                    .SettlementYNAnswerIDComboBox.Initialize(SettlementYNAnswerIDComboBox_CACHEITEM.Data, Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
                    If .TaxCapitalGainPropertyID IsNot Nothing Then .SettlementYNAnswerIDComboBox.SelectedValue = CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.SETTLEMENTYNANSWERID, True)
                End If

                ' The TSJType list is bound with its ID as the value and its name as the display
                ' text. For a new record nothing is selected.
                TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(Nothing, False, Nothing)
                If Not TSJTypeIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(TSJTypeIDComboBox_CACHEITEM, False, False)
                Else
                    .TSJTypeIDComboBox.Initialize(TSJTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.TSJType.Fields.TSJTYPEID, Common.DAL.Silos.TSJType.Fields.TSJTYPENAME)
                    If .TaxCapitalGainPropertyID IsNot Nothing Then .TSJTypeIDComboBox.SelectedValue = CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.TSJTYPEID, True)
                End If


                ' Existing records read InclSpouse_IsNo from their own row. New records look it up
                ' from the tax return, and the flag stays False when there is no TaxReturnID. The
                ' lookup result is read directly, with no Success check.
                If .TaxCapitalGainPropertyID IsNot Nothing Then .InclSpouse_IsNo = CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.INCLSPOUSE_ISNO, True)
                If .TaxCapitalGainPropertyID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
                If .TaxCapitalGainPropertyID IsNot Nothing Then .IsUS = CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.ISUS, True)
                ' For a new record, IsUS comes from the property address row. Because
                ' PropertyAddressID is Nothing on the first refresh, the flag only changes once an
                ' address ID has been set before a later refresh.
                If .TaxCapitalGainPropertyID Is Nothing AndAlso .PropertyAddressID IsNot Nothing Then .IsUS = RENNONOR.DataLayer.Address.Get(.PropertyAddressID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.Address.Fields.ISUS, True)
                If .TaxCapitalGainPropertyID IsNot Nothing Then .IsVersion2OrGreater = CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.ISVERSION2ORGREATER, True)
                ' Each new-record flag runs its own TaxReturn_Simple query, so one refresh of a
                ' new record can query the same tax return up to four times.
                If .TaxCapitalGainPropertyID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .IsVersion2OrGreater = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.ISVERSION2ORGREATER, True)
                'Set other label 
                If .IsVersion2OrGreater Then
                    ' When IsVersion2OrGreater is True, the settlement question's caption ends in
                    ' an asterisk; otherwise the same text has no asterisk.
                    .SettlementYNAnswerIDComboBox_Label.Caption = "Mortgage Settled?: *"
                Else
                    .SettlementYNAnswerIDComboBox_Label.Caption = "Mortgage Settled?: "
                End If
                If .TaxCapitalGainPropertyID IsNot Nothing Then .Settlement_IsYes = CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.SETTLEMENT_ISYES, True)
                ' For a new record, Settlement_IsYes is found by fetching the chosen YNAnswer row
                ' and reading its ISYES column. With no selection the flag keeps its earlier
                ' value, which is False on the first refresh.
                If .TaxCapitalGainPropertyID Is Nothing AndAlso .SettlementYNAnswerIDComboBox.SelectedValue IsNot Nothing Then .Settlement_IsYes = RENNONOR.DataLayer.YNAnswer.Get(False, .SettlementYNAnswerIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISYES, True)
                'Set other label 
                If .Settlement_IsYes Then
                    ' Both settlement captions depend only on Settlement_IsYes. If
                    ' Settlement_IsYes is True, "Mortgage Settlement Amt: *" and "Mortgage
                    ' Settlement Date: *" are shown; if it is False, both drop the asterisk.
                    .SettlementAmtTextBox_Label.Caption = "Mortgage Settlement Amt: *"
                Else
                    .SettlementAmtTextBox_Label.Caption = "Mortgage Settlement Amt: "
                End If
                'Set other label 
                If .Settlement_IsYes Then
                    .SettlementDateDatePicker_Label.Caption = "Mortgage Settlement Date: *"
                Else
                    .SettlementDateDatePicker_Label.Caption = "Mortgage Settlement Date: "
                End If
                If .TaxCapitalGainPropertyID IsNot Nothing Then .TaxReturnStatusID_IsFinal = CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                If .TaxCapitalGainPropertyID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                ' VersionNo is nullable. It comes from the record for an existing row, from the
                ' tax return for a new row that has a TaxReturnID, and otherwise stays Nothing
                ' from initialisation.
                If .TaxCapitalGainPropertyID IsNot Nothing Then .VersionNo = CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.VERSIONNO, True)
                If .TaxCapitalGainPropertyID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO, True)
                'Calculated field
                If .TaxCapitalGainPropertyID IsNot Nothing Then .PropertyFullAddressTextBox.Value = CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxCapitalGainProperty.Fields.PROPERTYFULLADDRESS, True)
                ' For a new record the full address text comes from the address row, matching what
                ' an existing record reads from its own PROPERTYFULLADDRESS column.
                If .TaxCapitalGainPropertyID Is Nothing AndAlso .PropertyAddressID IsNot Nothing Then .PropertyFullAddressTextBox.Value = RENNONOR.DataLayer.Address.Get(.PropertyAddressID, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.FULLADDRESS, True)
                '*********************************************************
                '.======> END Data Binding for ALL control populations
                '*********************************************************

                WFSV.IsSuppressEvents = False
                ' Binding ends with IsDirty cleared, so a screen that has just been refreshed
                ' reports no unsaved changes.
                IsDirty = False
                Catch
                    ' Suppression is lifted before rethrowing, so a failed lookup or load does not
                    ' leave events switched off for the rest of the screen.
                    WFSV.IsSuppressEvents = False
                    Throw
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Copies the current value of each of the five date pickers into its InitialValue, a
        ''' snapshot of whatever they hold at call time. Calling it after RefreshControls records
        ''' the bound dates; no other control type is touched.
        ''' </summary>
        Public Sub SetControlInitialValues()
            With _cfg.Fields
                .MortgageLastNegotiatedDateDatePicker.InitialValue = .MortgageLastNegotiatedDateDatePicker.Value
                .MortgageOriginationDateDatePicker.InitialValue = .MortgageOriginationDateDatePicker.Value
                .PurchaseDateDatePicker.InitialValue = .PurchaseDateDatePicker.Value
                .SaleDateDatePicker.InitialValue = .SaleDateDatePicker.Value
                .SettlementDateDatePicker.InitialValue = .SettlementDateDatePicker.Value
            End With
        End Sub 'SetControlInitialValues

        ''' <summary>
        ''' Collects every range error rather than stopping at the first one, shows them all in one
        ''' message box, and returns True only when the list is empty.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim ErrorMessage As New List(Of String)

                ' An empty box is skipped, so only entered values are checked against the
                ' control's own MinValue. For example, a value of -1 in a box whose MinValue is 0
                ' adds this line and makes the method return False.
                If .NoOfRentalDaysTextBox.Value IsNot Nothing AndAlso .NoOfRentalDaysTextBox.Value < .NoOfRentalDaysTextBox.MinValue Then ErrorMessage.Add($"* Duration (Days) is less than the minimum value ({ .NoOfRentalDaysTextBox.MinValue})")
                If .PurchasePriceTextBox.Value IsNot Nothing AndAlso .PurchasePriceTextBox.Value < .PurchasePriceTextBox.MinValue Then ErrorMessage.Add($"* Purchase Price is less than the minimum value ({ .PurchasePriceTextBox.MinValue})")
                If .SaleExpenseAmtTextBox.Value IsNot Nothing AndAlso .SaleExpenseAmtTextBox.Value < .SaleExpenseAmtTextBox.MinValue Then ErrorMessage.Add($"* Selling Expenses Amount is less than the minimum value ({ .SaleExpenseAmtTextBox.MinValue})")
                If .SalePriceTextBox.Value IsNot Nothing AndAlso .SalePriceTextBox.Value < .SalePriceTextBox.MinValue Then ErrorMessage.Add($"* Sale Price is less than the minimum value ({ .SalePriceTextBox.MinValue})")
                If .SettlementAmtTextBox.Value IsNot Nothing AndAlso .SettlementAmtTextBox.Value < .SettlementAmtTextBox.MinValue Then ErrorMessage.Add($"* Mortgage Settlement Amt is less than the minimum value ({ .SettlementAmtTextBox.MinValue})")

                ' Messages are joined with line breaks, one per failed field, each starting with
                ' an asterisk marker.
                If ErrorMessage.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, ErrorMessage), False)

                Main_PreSave = ErrorMessage.Count = 0
            End With
        End Function

        'Save the display data to the database
        Public Function Main_Save() As Boolean

            ' Sends every control value and key field in the order the Save call defines, with
            ' Nothing passed in two positions. TaxCapitalGainPropertyID is Nothing for a new
            ' record.
            Dim ProcResult = RENNONOR.DataLayer.TaxCapitalGainProperty.Save(_cfg.Fields.TaxCapitalGainPropertyID, _cfg.Fields.TaxReturnID, _cfg.Fields.TSJTypeIDComboBox.SelectedValue, _cfg.Fields.PropertyAddressID, _cfg.Fields.PurchaseDateDatePicker.Value, _cfg.Fields.SaleDateDatePicker.Value, _cfg.Fields.SaleExpenseAmtTextBox.Value, _cfg.Fields.SaleExpenseTextTextBox.Value, _cfg.Fields.EverRentedYNAnswerIDComboBox.SelectedValue, _cfg.Fields.NoOfRentalDaysTextBox.Value, _cfg.Fields.PrimaryResidenceYNAnswerIDComboBox.SelectedValue, _cfg.Fields.OtherSaleYNAnswerIDComboBox.SelectedValue, _cfg.Fields.HomeExclusionYNAnswerIDComboBox.SelectedValue, _cfg.Fields.CurrencyIDComboBox.SelectedValue, _cfg.Fields.PurchasePriceTextBox.Value, _cfg.Fields.SalePriceTextBox.Value, _cfg.Fields.PropertyImprovementYNAnswerIDComboBox.SelectedValue, _cfg.Fields.SettlementYNAnswerIDComboBox.SelectedValue, _cfg.Fields.SettlementDateDatePicker.Value, _cfg.Fields.SettlementCurrencyIDComboBox.SelectedValue, _cfg.Fields.SettlementAmtTextBox.Value, Nothing, _cfg.Fields.MortgageOriginationDateDatePicker.Value, _cfg.Fields.MortgageLastNegotiatedDateDatePicker.Value, Nothing)

            ' On success the returned value replaces the ID. After a first save, the next refresh
            ' or save treats the screen as an existing record.
            If ProcResult.Success Then
                'Set the TaxCapitalGainPropertyID in case we have just done a save (which performs an insert and returns a new ID)
                _cfg.Fields.TaxCapitalGainPropertyID = ProcResult.ReturnValue

                'We have completed our save so reset the dirty field
                IsDirty = False
            Else
                ' Only non-validation failures are logged. Validation and other failures alike are
                ' shown to the user, and IsDirty stays as it was so the changes still count as
                ' unsaved.
                If ProcResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(ProcResult)
                End If
                MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Recorded whether the save succeeded or not, so the rest of the editor can see
            ' whether this result carried a row-version validation.
            _cfg.HasRowVersionValidation = ProcResult.HasRowVersionValidation

            ' The returned Boolean mirrors the data-layer result; the user-facing message has
            ' already been shown on failure.
            Main_Save = ProcResult.Success
        End Function

        'Delete the current TaxCapitalGainProperty
        Public Function Delete() As Boolean
            'Delete the TaxCapitalGainProperty
            Dim ProcResult = RENNONOR.DataLayer.TaxCapitalGainProperty.Delete(_cfg.Fields.TaxCapitalGainPropertyID, Nothing, Nothing)

            ' A successful delete leaves the ID, IsDirty and the controls unchanged. Anything that
            ' follows must rely on the returned value.
            If ProcResult.Success Then
                Delete = True
            Else
                ' Failure is handled the same way as in Main_Save: only non-validation errors are
                ' logged, and the user message is always shown before False is returned.
                If ProcResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(ProcResult)
                End If
                MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage(Nothing, Nothing), False)
                Delete = False
            End If
        End Function

    End Class

End Namespace
