' Binds one tax-interest record to the editor fields held in the shared configuration.
' RefreshControls resets those fields on first use, loads the record into SCREENDATA through
' LoadScreenData, fills the lookup combos and copies each stored column into its control; with no
' record id it takes defaults from the parent tax return instead. Main_PreSave checks amount
' minimums, Main_Save writes the fields back and adopts the returned id, and Delete removes the
' record by that id. WFSV.IsSuppressEvents is raised while controls are filled and lowered before
' a normal return, and IsDirty is cleared after a refresh and after a successful save.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxInterest_NonUS.Editor
Public Class DataBinder
	''' <summary>
	''' Shared configuration whose Fields, SpawnParameters and flags are read and written by every
	''' method here.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	Public Property IsDirty As Boolean = False

	Public Sub New(configuration As Configuration)
		_cfg = configuration
		IsDirty = False
	End Sub

	''' <summary>
	''' With an id, the fetched result must succeed and hold exactly one row or a
	''' ScreenDataException is raised, its second flag set only for the row-count case; without an
	''' id the cached item is cleared.
	''' </summary>
	Private Sub LoadScreenData()
		With _cfg.Fields
			If .TaxInterestID IsNot Nothing Then
				Dim cacheItem As CacheItem = RENNONOR.DataLayer.TaxInterest.Get(.TaxInterestID, Nothing)
				If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False, False)
				If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True, False)
				SCREENDATA.CacheItem = cacheItem
			Else
				SCREENDATA.CacheItem = Nothing
			End If
		End With
	End Sub

	Public Sub RefreshControls()
		With _cfg.Fields
			' Form initialization tasks
			WFSV.IsSuppressEvents = True

			' The reset runs only while IsInitialised is False, so a later refresh keeps the
			' current id, for example one assigned by Main_Save, and reloads that record.
			If Not _cfg.IsInitialised Then
				' initialise some default values
				' initialise  any parent keys from spawnparameters
				.ClientID = Nothing
				.HasProformaData = False
				.TaxInterestID = Nothing
				.TaxReturnID = Nothing
				.BankAccountNoTextBox.Value = Nothing
				.BankNameTextBox.Value = Nothing
				.CountryIDComboBox.SelectedValue = Nothing
				.CurrencyIDComboBox.SelectedValue = Nothing
				.InterestAmtTextBox.Value = Nothing
				.PriorYearInterestAmtUSDTextBox.Value = Nothing
				.TaxAmtTextBox.Value = Nothing
				.TSJTypeIDComboBox.SelectedValue = Nothing
				.InclSpouse_IsNo = False
				.TaxReturnStatusID_IsFinal = False
				.VersionNo = Nothing
				' The id is set last, after every field is cleared; a null id from the spawn
				' parameters means a new record.
				.TaxInterestID = _cfg.SpawnParameters.TaxInterestID
			End If
			LoadScreenData

			' IsAbortAndClose is checked after the load so nothing is bound when the screen is
			' closing; events are re-enabled before leaving.
			If _cfg.IsAbortAndClose Then
				WFSV.IsSuppressEvents = False
				Exit Sub
			End If

			If .TaxInterestID IsNot Nothing Then
				.ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxInterest.Fields.CLIENTID)
			End If
			If .TaxInterestID IsNot Nothing Then
				.HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxInterest.Fields.HASPROFORMADATA)
			End If
			If .TaxInterestID IsNot Nothing Then
				.TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxInterest.Fields.TAXRETURNID)
			End If

			' A new record gets its parent tax return id from the spawn parameters, and only on
			' the first refresh.
			If .TaxInterestID Is Nothing AndAlso Not _cfg.IsInitialised Then
				.TaxReturnID = _cfg.SpawnParameters.TaxReturnID
			End If
			If .TaxInterestID IsNot Nothing Then
				.BankAccountNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxInterest.Fields.BANKACCOUNTNO)
			End If

			' For a new record, the account-number validation handler runs directly on any number
			' already present, such as one typed before a later refresh, and its message is shown.
			If .TaxInterestID Is Nothing AndAlso .BankAccountNoTextBox.Value IsNot Nothing Then
				_cfg.CustomMethodResult = _cfg.CustomMethods.BankAccountNoTextBox_Validated(.BankAccountNoTextBox, Nothing)
				If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
			End If
			If .TaxInterestID IsNot Nothing Then
				.BankNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxInterest.Fields.BANKNAME)
			End If

			' Each combo is bound to its lookup list before its stored value is selected, so the
			' selection has an item to match.
			SCREENDATA.CountryIDComboBox_CACHEITEM = RENNONOR.DataLayer.Country.Get(Nothing, True, False, True, Nothing)
			If Not SCREENDATA.CountryIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CountryIDComboBox_CACHEITEM)
			.CountryIDComboBox.Initialize(SCREENDATA.CountryIDComboBox_CACHEITEM.Data, Silos.Country.Fields.COUNTRYID, Silos.Country.Fields.COUNTRYNAME)

			If .TaxInterestID IsNot Nothing Then
				.CountryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxInterest.Fields.COUNTRYID)
			End If

			SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, False, Nothing)
			If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM)
			.CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, Silos.Currency.Fields.CURRENCYID, Silos.Currency.Fields.CURRENCYCODE)

			If .TaxInterestID IsNot Nothing Then
				.CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxInterest.Fields.CURRENCYID)
			End If
			If .TaxInterestID IsNot Nothing Then
				.InterestAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxInterest.Fields.INTERESTAMT)
			End If
			If .TaxInterestID IsNot Nothing Then
				.PriorYearInterestAmtUSDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxInterest.Fields.PRIORYEARINTERESTAMTUSD)
			End If
			If .TaxInterestID IsNot Nothing Then
				.TaxAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxInterest.Fields.TAXAMT)
			End If

			SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(Nothing, False, Nothing)
			If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM)
			.TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, Silos.TSJType.Fields.TSJTYPEID, Silos.TSJType.Fields.TSJTYPENAME)

			If .TaxInterestID IsNot Nothing Then
				.TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxInterest.Fields.TSJTYPEID)
			End If
			If .TaxInterestID IsNot Nothing Then
				.InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxInterest.Fields.INCLSPOUSE_ISNO)
			End If
			' For a new record under a tax return, the spouse flag, the final status and the
			' version number come from the parent return, which each of these three steps fetches
			' separately.
			If .TaxInterestID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then
				.InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO)
			End If
			If .TaxInterestID IsNot Nothing Then
				.TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxInterest.Fields.TAXRETURNSTATUSID_ISFINAL)
			End If
			If .TaxInterestID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then
				.TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL)
			End If
			If .TaxInterestID IsNot Nothing Then
				.VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxInterest.Fields.VERSIONNO)
			End If
			If .TaxInterestID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then
				.VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(Silos.TaxReturn_Simple.Fields.VERSIONNO)
			End If


			WFSV.IsSuppressEvents = False
			' Values set while filling are not user edits, so the dirty flag is cleared at the
			' end.
			IsDirty = False
		End With
	End Sub

	Public Sub SetControlInitialValues()
	End Sub

	''' <summary>
	''' Only non-null amounts are checked, and all messages are shown together in one box. For
	''' example, an interest amount of -5 against a MinValue of 0 adds one message and the function
	''' returns False.
	''' </summary>
	Public Function Main_PreSave As Boolean
		With _cfg.Fields
			Dim controlMessages As New List(Of String)
			If .InterestAmtTextBox.Value IsNot Nothing Then
				If .InterestAmtTextBox.Value < .InterestAmtTextBox.MinValue Then controlMessages.Add($"* Interest Amt is less than the minimum value ({.InterestAmtTextBox.MinValue})")
			End If
			If .TaxAmtTextBox.Value IsNot Nothing Then
				If .TaxAmtTextBox.Value < .TaxAmtTextBox.MinValue Then controlMessages.Add($"* Tax Withheld is less than the minimum value ({.TaxAmtTextBox.MinValue})")
			End If
			If controlMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, controlMessages))
			Return controlMessages.Count = 0
		End With
	End Function

	''' <summary>
	''' A null id creates a record. On success the returned value becomes the id, so the next save
	''' updates that row and a refresh loads it. A failure that is not a validation failure is
	''' logged as well as shown. The row-version flag is copied on both outcomes.
	''' </summary>
	Public Function Main_Save As Boolean
		With _cfg.Fields
			Dim ProcResult As ProcResult

			ProcResult = RENNONOR.DataLayer.TaxInterest_NonUS.Save(
				.TaxInterestID,
				.TaxReturnID,
				.BankNameTextBox.Value,
				.BankAccountNoTextBox.Value,
				.CountryIDComboBox.SelectedValue,
				.TSJTypeIDComboBox.SelectedValue,
				.CurrencyIDComboBox.SelectedValue,
				.InterestAmtTextBox.Value,
				.TaxAmtTextBox.Value,
				Nothing,
				Nothing
			)

			If ProcResult.Success Then
				.TaxInterestID = ProcResult.ReturnValue
				IsDirty = False
			Else
				If ProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(ProcResult)
				MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage)
			End If

			_cfg.HasRowVersionValidation = ProcResult.HasRowVersionValidation
			Return ProcResult.Success
		End With
	End Function

	''' <summary>
	''' Deletes by the current id. On failure it logs errors that are not validation errors, shows
	''' the user message and returns False.
	''' </summary>
	Public Function Delete As Boolean
		With _cfg.Fields
			Dim ProcResult As ProcResult
			ProcResult = RENNONOR.DataLayer.TaxInterest.Delete(.TaxInterestID, Nothing, Nothing)
			If ProcResult.Success Then
				Return True
			Else
				If ProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(ProcResult)
				MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage)
				Return False
			End If
		End With
	End Function

End Class
End Namespace
