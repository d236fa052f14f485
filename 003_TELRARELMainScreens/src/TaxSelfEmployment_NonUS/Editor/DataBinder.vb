' Binds one self-employment record between the data layer and the editor controls held in the
' configuration's Fields. RefreshControls resets the fields on first use, loads the record through
' LoadScreenData into SCREENDATA.CacheItem, fills each lookup combo box from its own data-layer
' query, and then either copies stored values into the controls or, for a record without an ID,
' derives defaults from the spawn parameters, the linked tax return and the chosen answers.
' Main_PreSave checks minimum values, and Main_Save then sends the control values to the save
' procedure and keeps the returned ID; Delete removes the record by that same ID. IsDirty is
' cleared after a completed refresh and after a successful save, and events stay suppressed for
' the whole control fill.
Namespace TaxSelfEmployment_NonUS.Editor
	Public Class DataBinder
		''' <summary>
		''' Shared configuration that every method reads and writes: Fields holds the controls and
		''' ID state, and IsInitialised, SpawnParameters, IsAbortAndClose and
		''' HasRowVersionValidation live there too.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Cleared in the constructor, at the end of a completed RefreshControls and after a
		''' successful Main_Save; no code here sets it to True.
		''' </summary>
		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			_cfg = configuration

			Me.IsDirty = False
		End Sub

		''' <summary>
		''' With an ID, fetches the record and requires both a successful result and exactly one
		''' row, throwing ScreenDataException otherwise; a wrong row count passes True as the second
		''' flag. Without an ID, CacheItem is cleared so no stale record remains. RefreshControls
		''' reads CacheItem only when the ID has a value, which keeps it from reading a Nothing
		''' cache item.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields

				If .TaxSelfEmploymentID.HasValue Then
					Dim cacheItem = RENNONOR.DataLayer.TaxSelfEmployment.Get(.TaxSelfEmploymentID, Nothing)

					If Not cacheItem.Success Then
						Throw New TELRAREL.Common.Structures.ScreenDataException(cacheItem, False, False)
					End If

					If Not cacheItem.IsSingleRow Then
						Throw New TELRAREL.Common.Structures.ScreenDataException(cacheItem, True, False)
					End If

					SCREENDATA.CacheItem = cacheItem
				Else
					SCREENDATA.CacheItem = Nothing
				End If

			End With
		End Sub

		Public Sub RefreshControls()
			With _cfg.Fields

				' Set before the Try so the Finally restores it on every exit, including when a
				' ScreenDataException is thrown partway through filling.
				WFSV.IsSuppressEvents = True
				Try

				' Runs only on the first refresh: all field state is reset and the ID comes from
				' the spawn parameters. On later refreshes the current ID is kept, so after
				' Main_Save stores a new ID a refresh reloads that saved row rather than the spawn
				' value.
				If Not _cfg.IsInitialised Then
					.AddressID = Nothing
					.HasNoProformaData = False
					.HasProformaData = False
					.TaxReturnID = Nothing
					.TaxSelfEmploymentID = Nothing

					.BusinessActivityAreaIDComboBox.SelectedValue = Nothing
					.BusinessNameTextBox.Value = Nothing
					.BusinessSqFtTextBox.Value = Nothing
					.CurrencyIDComboBox.SelectedValue = Nothing
					.ExchangeRateTextBox.Value = Nothing
					.ExchangeRate1TextBox.Value = Nothing
					.ExpenseYNAnswerIDComboBox.SelectedValue = Nothing
					.HomeSqFtTextBox.Value = Nothing
					.IncomeTextBox.Value = Nothing
					.LocalTaxTextBox.Value = Nothing
					.LocalTaxYNAnswerIDComboBox.SelectedValue = Nothing
					.NotesTextBox.Value = Nothing
					.OtherBusinessActivityNameTextBox.Value = Nothing
					.PriorYearIncomeUSDTextBox.Value = Nothing
					.StartDateDatePicker.Value = Nothing
					.TSJTypeIDComboBox.SelectedValue = Nothing
					.USDIncomeTextBox.Value = Nothing
					.USDLocalTaxTextBox.Value = Nothing
					.UsedHomeYNAnswerIDComboBox.SelectedValue = Nothing
					.InclSpouse_IsNo = False
					.IsVersion2OrGreater = False
					.IsVersion3OrLess = False
					.IsVersion4OrGreater = False
					.LocalTax_IsYes = False
					.UsedHome_IsYes = False
					.VersionNo = Nothing

					.BusinessActivityIDComboBox.SelectedValue = Nothing
					.CurrencyCodeTextBox.Value = Nothing
					.FullAddressTextBox.Value = Nothing

					.TaxSelfEmploymentID = _cfg.SpawnParameters.TaxSelfEmploymentID

				End If

				' Must run after the ID is settled above and before any GetSingleValue call on
				' SCREENDATA.CacheItem below.
				LoadScreenData()

				' Returning here skips the IsDirty reset at the end of the method, because the
				' Return leaves the whole Sub.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Return
				End If


				If .TaxSelfEmploymentID.HasValue Then
					.AddressID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.ADDRESSID, True)
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.HasNoProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.HASNOPROFORMADATA, True)
				End If

				' A new record on first refresh defaults to having no proforma data. For example,
				' a spawn with no ID gives HasNoProformaData True, so the start date caption below
				' gets the trailing asterisk.
				If Not .TaxSelfEmploymentID.HasValue AndAlso Not _cfg.IsInitialised Then
					.HasNoProformaData = True
				End If

				' The trailing asterisk marks a field as required; each caption is derived from a
				' flag computed just above it, so flags must be set before their captions.
				If .HasNoProformaData Then
					.StartDateDatePicker_Label.Caption = "Date Started or Incorporated: *"
				Else
					.StartDateDatePicker_Label.Caption = "Date Started or Incorporated: "
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.HASPROFORMADATA, True)
				End If
				' A new record on first refresh starts without proforma data.
				If Not .TaxSelfEmploymentID.HasValue AndAlso Not _cfg.IsInitialised Then

					.HasProformaData = False
				End If


				If .TaxSelfEmploymentID.HasValue Then
					.TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.TAXRETURNID, True)
				End If

				' A new record takes its tax return from the spawn parameters; the InclSpouse,
				' version and VersionNo lookups further down only run when this has a value.
				If Not .TaxSelfEmploymentID.HasValue AndAlso Not _cfg.IsInitialised Then
					.TaxReturnID = _cfg.SpawnParameters.TaxReturnID
				End If

				'Filling BusinessActivityAreaIDComboBox Control
				SCREENDATA.BusinessActivityAreaIDComboBox_CACHEITEM = RENNONOR.DataLayer.BusinessActivityArea.Get(Nothing, Nothing)

				' Each lookup combo follows the same steps: query into its own SCREENDATA cache
				' item, throw on failure, Initialize with the ID column as value and the name
				' column as display text, and then apply the stored selection if a record exists.
				If Not SCREENDATA.BusinessActivityAreaIDComboBox_CACHEITEM.Success Then
					Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.BusinessActivityAreaIDComboBox_CACHEITEM, False, False)
				End If

				.BusinessActivityAreaIDComboBox.Initialize(SCREENDATA.BusinessActivityAreaIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.BusinessActivityArea.Fields.BUSINESSACTIVITYAREAID, TELRAREL.Common.DAL.Silos.BusinessActivityArea.Fields.BUSINESSACTIVITYAREANAME)

				If .TaxSelfEmploymentID.HasValue Then
					.BusinessActivityAreaIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.BUSINESSACTIVITYAREAID, True)
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.BusinessNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.BUSINESSNAME, True)
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.BusinessSqFtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.BUSINESSSQFT, True)
				End If

				'Filling CurrencyIDComboBox Control
				SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, False, Nothing)

				If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then
					Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM, False, False)
				End If

				.CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.Currency.Fields.CURRENCYID, TELRAREL.Common.DAL.Silos.Currency.Fields.CURRENCYCODE)

				If .TaxSelfEmploymentID.HasValue Then
					.CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.CURRENCYID, True)
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.ExchangeRateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.EXCHANGERATE, True)
				End If

				If .TaxSelfEmploymentID.HasValue Then
					' Both exchange-rate boxes are filled from the same stored EXCHANGERATE
					' column.
					.ExchangeRate1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.EXCHANGERATE, True)
				End If

				'Filling ExpenseYNAnswerIDComboBox Control
				SCREENDATA.ExpenseYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)

				' The three yes/no combos each run the same YNAnswer query separately and each
				' keep their own cache item.
				If Not SCREENDATA.ExpenseYNAnswerIDComboBox_CACHEITEM.Success Then
					Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.ExpenseYNAnswerIDComboBox_CACHEITEM, False, False)
				End If

				.ExpenseYNAnswerIDComboBox.Initialize(SCREENDATA.ExpenseYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)

				If .TaxSelfEmploymentID.HasValue Then
					.ExpenseYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.EXPENSEYNANSWERID, True)
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.HomeSqFtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.HOMESQFT, True)
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.IncomeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.INCOME, True)
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.LocalTaxTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.LOCALTAX, True)
				End If

				'Filling LocalTaxYNAnswerIDComboBox Control
				SCREENDATA.LocalTaxYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)

				If Not SCREENDATA.LocalTaxYNAnswerIDComboBox_CACHEITEM.Success Then
					Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.LocalTaxYNAnswerIDComboBox_CACHEITEM, False, False)
				End If

				.LocalTaxYNAnswerIDComboBox.Initialize(SCREENDATA.LocalTaxYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)

				If .TaxSelfEmploymentID.HasValue Then
					.LocalTaxYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.LOCALTAXYNANSWERID, True)
				End If
				' This preset is applied before LocalTax_IsYes is derived further down, so for a
				' new record that lookup reads this default answer rather than an empty selection.
				If Not .TaxSelfEmploymentID.HasValue AndAlso Not _cfg.IsInitialised Then

					.LocalTaxYNAnswerIDComboBox.SelectedValue = 1 'Default NO
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.NOTES, True)
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.OtherBusinessActivityNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.OTHERBUSINESSACTIVITYNAME, True)
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.PriorYearIncomeUSDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.PRIORYEARINCOMEUSD, True)
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.StartDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.STARTDATE, True)
				End If

				'Filling TSJTypeIDComboBox Control
				SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(Nothing, False, Nothing)

				If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then
					Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM, False, False)
				End If

				.TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.TSJType.Fields.TSJTYPEID, TELRAREL.Common.DAL.Silos.TSJType.Fields.TSJTYPENAME)

				If .TaxSelfEmploymentID.HasValue Then
					.TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.TSJTYPEID, True)
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.USDIncomeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.USDINCOME, True)
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.USDLocalTaxTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.USDLOCALTAX, True)
				End If

				'Filling UsedHomeYNAnswerIDComboBox Control
				SCREENDATA.UsedHomeYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)

				If Not SCREENDATA.UsedHomeYNAnswerIDComboBox_CACHEITEM.Success Then
					Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.UsedHomeYNAnswerIDComboBox_CACHEITEM, False, False)
				End If

				.UsedHomeYNAnswerIDComboBox.Initialize(SCREENDATA.UsedHomeYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)

				If .TaxSelfEmploymentID.HasValue Then
					.UsedHomeYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.USEDHOMEYNANSWERID, True)
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.INCLSPOUSE_ISNO, True)
				End If
				' For a new record, the flag is copied from the tax return's simple view. Each
				' flag below runs its own TaxReturn_Simple.Get; when TaxReturnID is empty the
				' flags keep the False set by the first-refresh reset.
				If Not .TaxSelfEmploymentID.HasValue AndAlso .TaxReturnID.HasValue Then
					.InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.IsVersion2OrGreater = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.ISVERSION2ORGREATER, True)
				End If
				If Not .TaxSelfEmploymentID.HasValue AndAlso .TaxReturnID.HasValue Then
					.IsVersion2OrGreater = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.ISVERSION2ORGREATER, True)
				End If

				' Used Home is shown as required only for version 2 or greater.
				If .IsVersion2OrGreater Then
					.UsedHomeYNAnswerIDComboBox_Label.Caption = "Used Home?: *"
				Else
					.UsedHomeYNAnswerIDComboBox_Label.Caption = "Used Home?: "
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.IsVersion3OrLess = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.ISVERSION3ORLESS, True)
				End If
				If Not .TaxSelfEmploymentID.HasValue AndAlso .TaxReturnID.HasValue Then
					.IsVersion3OrLess = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.ISVERSION3ORLESS, True)
				End If

				' The legacy activity name is shown as required only for version 3 or less.
				If .IsVersion3OrLess Then
					.OtherBusinessActivityNameTextBox_Label.Caption = "Business Activity (legacy): *"
				Else
					.OtherBusinessActivityNameTextBox_Label.Caption = "Business Activity (legacy): "
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.IsVersion4OrGreater = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.ISVERSION4ORGREATER, True)
				End If
				If Not .TaxSelfEmploymentID.HasValue AndAlso .TaxReturnID.HasValue Then
					.IsVersion4OrGreater = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.ISVERSION4ORGREATER, True)
				End If

				' Both IRS activity captions, this one and the next, follow the same version 4 or
				' greater flag.
				If .IsVersion4OrGreater Then
					.BusinessActivityAreaIDComboBox_Label.Caption = "IRS Business Activity Area: *"
				Else
					.BusinessActivityAreaIDComboBox_Label.Caption = "IRS Business Activity Area: "
				End If

				If .IsVersion4OrGreater Then
					.BusinessActivityIDComboBox_Label.Caption = "IRS Business Activity: *"
				Else
					.BusinessActivityIDComboBox_Label.Caption = "IRS Business Activity: "
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.LocalTax_IsYes = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.LOCALTAX_ISYES, True)
				End If
				' For a new record, the selected answer ID is resolved to its ISYES value by
				' querying YNAnswer for that single ID; with no selection the flag keeps its
				' earlier value.
				If Not .TaxSelfEmploymentID.HasValue AndAlso .LocalTaxYNAnswerIDComboBox.SelectedValue.HasValue Then
					.LocalTax_IsYes = RENNONOR.DataLayer.YNAnswer.Get(False, .LocalTaxYNAnswerIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISYES, True)
				End If

				If .LocalTax_IsYes Then
					.LocalTaxTextBox_Label.Caption = "Tax Return Tax Due Amt: *"
				Else
					.LocalTaxTextBox_Label.Caption = "Tax Return Tax Due Amt: "
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.UsedHome_IsYes = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.USEDHOME_ISYES, True)
				End If
				' For example, a new record with no Used Home answer selected leaves
				' UsedHome_IsYes False, so neither square-footage caption gets an asterisk.
				If Not .TaxSelfEmploymentID.HasValue AndAlso .UsedHomeYNAnswerIDComboBox.SelectedValue.HasValue Then
					.UsedHome_IsYes = RENNONOR.DataLayer.YNAnswer.Get(False, .UsedHomeYNAnswerIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISYES, True)
				End If

				If .UsedHome_IsYes Then
					.BusinessSqFtTextBox_Label.Caption = "Business Sq Ft: *"
				Else
					.BusinessSqFtTextBox_Label.Caption = "Business Sq Ft: "
				End If

				If .UsedHome_IsYes Then
					.HomeSqFtTextBox_Label.Caption = "Home Sq Ft: *"
				Else
					.HomeSqFtTextBox_Label.Caption = "Home Sq Ft: "
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.VERSIONNO, True)
				End If
				If Not .TaxSelfEmploymentID.HasValue AndAlso .TaxReturnID.HasValue Then
					.VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO, True)
				End If

				' The activity list depends on the area: it is loaded filtered by the selected
				' area only when an area is set, with the dependency permission set to Hide;
				' otherwise the permission becomes Disable and the list is not initialised in this
				' call.
				If .BusinessActivityAreaIDComboBox.SelectedValue.HasValue Then
					.BusinessActivityIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
					SCREENDATA.BusinessActivityIDComboBox_CACHEITEM = RENNONOR.DataLayer.BusinessActivity.Get(Nothing, .BusinessActivityAreaIDComboBox.SelectedValue, Nothing)

					If Not SCREENDATA.BusinessActivityIDComboBox_CACHEITEM.Success Then
						Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.BusinessActivityIDComboBox_CACHEITEM, False, False)
					End If

					.BusinessActivityIDComboBox.Initialize(SCREENDATA.BusinessActivityIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.BusinessActivity.Fields.BUSINESSACTIVITYID, TELRAREL.Common.DAL.Silos.BusinessActivity.Fields.BUSINESSACTIVITYFULLNAME)

				Else
					.BusinessActivityIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
				End If


				' The stored activity is applied after the list is built, and whether or not an
				' area was selected above.
				If .TaxSelfEmploymentID.HasValue Then
					.BusinessActivityIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.BUSINESSACTIVITYID, True)
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.CurrencyCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.CURRENCYCODE, True)
				End If
				' For a new record, the code is looked up from the selected currency ID rather
				' than read from the cache item.
				If Not .TaxSelfEmploymentID.HasValue AndAlso .CurrencyIDComboBox.SelectedValue.HasValue Then
					.CurrencyCodeTextBox.Value = RENNONOR.DataLayer.Currency.Get(.CurrencyIDComboBox.SelectedValue, False, False, Nothing).GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Currency.Fields.CURRENCYCODE, True)
				End If

				If .TaxSelfEmploymentID.HasValue Then
					.FullAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.TaxSelfEmployment.Fields.FULLADDRESS, True)
				End If
				' For a new record the address text is looked up by AddressID; the first-refresh
				' reset clears AddressID, and it is never set from the spawn parameters.
				If Not .TaxSelfEmploymentID.HasValue AndAlso .AddressID.HasValue Then
					.FullAddressTextBox.Value = RENNONOR.DataLayer.Address.Get(.AddressID, Nothing).GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Address.Fields.FULLADDRESS, True)
				End If

				Finally
					WFSV.IsSuppressEvents = False
				End Try

			End With

			' Sits outside the Try, so it runs only when the refresh completes; an exception or
			' the abort Return leaves IsDirty unchanged.
			Me.IsDirty = False
		End Sub

		''' <summary>
		''' Records the initial value for the start date picker only; no other control's initial
		''' value is set here.
		''' </summary>
		Public Sub SetControlInitialValues()
			With _cfg.Fields
				.StartDateDatePicker.InitialValue = .StartDateDatePicker.Value
			End With
		End Sub

		''' <summary>
		''' Reflects the current text in the business name box, including unsaved edits, not the
		''' stored record.
		''' </summary>
		Public Function GetScreenSubTitle() As String
			Return _cfg.Fields.BusinessNameTextBox.Value
		End Function

		''' <summary>
		''' Checks four numeric boxes against each box's own MinValue and skips empty boxes. Every
		''' failure is collected and shown together in one message, one per line, and the result is
		''' True only when there are none. For example, Business Sq Ft at -5 with MinValue 0 adds "*
		''' Business Sq Ft is less than the minimum value (0)" and returns False. Captions marked
		''' with an asterisk are not checked here.
		''' </summary>
		Public Function Main_PreSave() As Boolean
			Dim errorList As New List(Of String)
			With _cfg.Fields
				If .BusinessSqFtTextBox.Value IsNot Nothing AndAlso .BusinessSqFtTextBox.Value < .BusinessSqFtTextBox.MinValue Then
					errorList.Add($"* Business Sq Ft is less than the minimum value ({.BusinessSqFtTextBox.MinValue})")
				End If
				If .HomeSqFtTextBox.Value IsNot Nothing AndAlso .HomeSqFtTextBox.Value < .HomeSqFtTextBox.MinValue Then
					errorList.Add($"* Home Sq Ft is less than the minimum value ({.HomeSqFtTextBox.MinValue})")
				End If
				If .IncomeTextBox.Value IsNot Nothing AndAlso .IncomeTextBox.Value < .IncomeTextBox.MinValue Then
					errorList.Add($"* Income is less than the minimum value ({.IncomeTextBox.MinValue})")
				End If
				If .LocalTaxTextBox.Value IsNot Nothing AndAlso .LocalTaxTextBox.Value < .LocalTaxTextBox.MinValue Then
					errorList.Add($"* Tax Return Tax Due Amt is less than the minimum value ({.LocalTaxTextBox.MinValue})")
				End If
			End With
			If errorList.Count > 0 Then
				RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorList), False)
			End If
			Return errorList.Count = 0
		End Function

		''' <summary>
		''' This procedure initiates a save of data from &quot;Controls&quot; to the Database of Data from &quot;Main or Master&quot; section.
		''' </summary>
		Public Function Main_Save() As Boolean
			With _cfg.Fields
				' Arguments are positional and must follow the save procedure's parameter order;
				' the last two are passed as Nothing. TaxSelfEmploymentID is Nothing for a new
				' record. Values bound by RefreshControls such as exchange rates, USD amounts,
				' currency code and address text are not sent.
				Dim procResult = RENNONOR.DataLayer.TaxSelfEmployment_NonUS.Save(
					.TaxSelfEmploymentID,
					.TaxReturnID,
					.TSJTypeIDComboBox.SelectedValue,
					.BusinessNameTextBox.Value,
					.BusinessActivityAreaIDComboBox.SelectedValue,
					.BusinessActivityIDComboBox.SelectedValue,
					.OtherBusinessActivityNameTextBox.Value,
					.AddressID,
					.CurrencyIDComboBox.SelectedValue,
					.IncomeTextBox.Value,
					.ExpenseYNAnswerIDComboBox.SelectedValue,
					.LocalTaxYNAnswerIDComboBox.SelectedValue,
					.LocalTaxTextBox.Value,
					.StartDateDatePicker.Value,
					.UsedHomeYNAnswerIDComboBox.SelectedValue,
					.BusinessSqFtTextBox.Value,
					.HomeSqFtTextBox.Value,
					.NotesTextBox.Value,
					Nothing,
					Nothing
				)

				If procResult.Success Then
					' Storing the returned ID means the next save passes it back and a later
					' refresh loads the saved row instead of treating the record as new.
					.TaxSelfEmploymentID = procResult.ReturnValue
					Me.IsDirty = False
				Else
					' Only failures that are not validation failures are logged, but every failure
					' is shown to the user.
					If procResult.IsNotValidation Then
						MainForm.LogScreenProcResultError(procResult)
					End If

					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
				End If

				' Copied whether or not the save succeeded, so the configuration always reflects
				' the latest save attempt.
				_cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

				Return procResult.Success
			End With
		End Function

		''' <summary>
		''' Deletes by the current ID without touching IsDirty or the field values; failures are
		''' logged and shown in the same way as in Main_Save.
		''' </summary>
		Public Function Delete() As Boolean
			Dim procResult = RENNONOR.DataLayer.TaxSelfEmployment.Delete(_cfg.Fields.TaxSelfEmploymentID, Nothing, Nothing)

			If procResult.Success Then
				Return True
			Else
				If procResult.IsNotValidation Then
					MainForm.LogScreenProcResultError(procResult)
				End If

				RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
				Return False
			End If
		End Function

	End Class
End Namespace
