' Binds one tax-interest record to the editor controls held in the configuration's Fields.
' RefreshControls loads the row through LoadScreenData and fills each control from the cached row
' when an ID exists. For a new record it fills them from the spawn parameters and the parent tax
' return instead, then clears the dirty flag. Main_PreSave checks the two amount boxes against
' their minimums, Main_Save writes all values and adopts the returned ID, and Delete removes the
' record by the current ID. Save and delete failures are logged only when they are not validation
' failures, and are always shown to the user.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers

Namespace TaxInterest_US.Editor
Public Class DataBinder

	''' <summary>
	''' Every method reads and writes through this configuration: its Fields, spawn parameters and
	''' the abort, initialised and row-version flags.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	''' <summary>
	''' Cleared by the constructor, at the end of RefreshControls and after a successful save;
	''' Delete leaves it unchanged.
	''' </summary>
	Property IsDirty As Boolean = False

	Sub New(configuration As Configuration)
		_cfg = configuration
		IsDirty = False
	End Sub

	''' <summary>
	''' Puts the single row in SCREENDATA.CacheItem, or sets it to Nothing for a new record, so
	''' RefreshControls reads the cache only when TaxInterestID has a value. A failed fetch and a
	''' result that is not a single row throw with a different second flag.
	''' </summary>
	Private Sub LoadScreenData()

		With _cfg.Fields

			If .TaxInterestID.HasValue Then
				Dim item As CacheItem = RENNONOR.DataLayer.TaxInterest.Get(.TaxInterestID, Nothing)
				If Not item.Success Then Throw New ScreenDataException(item, False, False)
				If Not item.IsSingleRow Then Throw New ScreenDataException(item, True, False)
				SCREENDATA.CacheItem = item
			Else
				SCREENDATA.CacheItem = Nothing
			End If

		End With

	End Sub

	Sub RefreshControls()

		With _cfg.Fields

			' Control values below are assigned with events suppressed; suppression is lifted
			' again at the abort exit and at the end.
			Settings.WFSV.IsSuppressEvents = True

			' On the first load every field is cleared and the ID comes from the spawn parameters.
			' On later refreshes the current ID is kept, so after a save has set TaxInterestID the
			' saved row is reloaded.
			If Not _cfg.IsInitialised Then
				.ClientID = Nothing
				.HasProformaData = False
				.TaxInterestID = Nothing
				.TaxReturnID = Nothing
				.BankAccountNoTextBox.Value = Nothing
				.BankNameTextBox.Value = Nothing
				.Form1099YNAnswerIDComboBox.SelectedValue = Nothing
				.InterestAmtTextBox.Value = Nothing
				.PriorYearInterestAmtUSDTextBox.Value = Nothing
				.TaxAmtTextBox.Value = Nothing
				.TSJTypeIDComboBox.SelectedValue = Nothing
				.Form1099YNAnswerID_IsNotYes = False
				.InclSpouse_IsNo = False
				.TaxReturnStatusID_IsFinal = False
				.VersionNo = Nothing
				.TaxInterestID = _cfg.SpawnParameters.TaxInterestID
			End If

			LoadScreenData()

			' Leaves before any cached value is read, re-enabling events first so the form is not
			' left suppressed.
			If _cfg.IsAbortAndClose Then
				Settings.WFSV.IsSuppressEvents = False
				Exit Sub
			End If

			If .TaxInterestID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxInterest.Fields.CLIENTID, True)
			If .TaxInterestID.HasValue Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxInterest.Fields.HASPROFORMADATA, True)
			If .TaxInterestID.HasValue Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxInterest.Fields.TAXRETURNID, True)
			' A new record takes its tax return from the spawn parameters only on the first load;
			' later refreshes keep the value already in Fields.
			If Not .TaxInterestID.HasValue AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
			If .TaxInterestID.HasValue Then .BankAccountNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxInterest.Fields.BANKACCOUNTNO, True)
			' For a new record that already has an account number, the custom validation runs and
			' any message it returns is shown.
			If Not .TaxInterestID.HasValue AndAlso Not .BankAccountNoTextBox.Value Is Nothing Then
				_cfg.CustomMethodResult = _cfg.CustomMethods.BankAccountNoTextBox_Validated(.BankAccountNoTextBox, Nothing)
				If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
			End If
			If .TaxInterestID.HasValue Then .BankNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxInterest.Fields.BANKNAME, True)
			' Both lookup lists are reloaded on every refresh, before SelectedValue is set, so the
			' stored ID can match an item in the list.
			SCREENDATA.Form1099YNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
			If Not SCREENDATA.Form1099YNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.Form1099YNAnswerIDComboBox_CACHEITEM, False, False)
			.Form1099YNAnswerIDComboBox.Initialize(SCREENDATA.Form1099YNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)
			If .TaxInterestID.HasValue Then .Form1099YNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxInterest.Fields.FORM1099YNANSWERID, True)
			If .TaxInterestID.HasValue Then .InterestAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TaxInterest.Fields.INTERESTAMT, True)
			If .TaxInterestID.HasValue Then .PriorYearInterestAmtUSDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TaxInterest.Fields.PRIORYEARINTERESTAMTUSD, True)
			If .TaxInterestID.HasValue Then .TaxAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TaxInterest.Fields.TAXAMT, True)
			SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(Nothing, False, Nothing)
			If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM, False, False)
			.TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, TSJType.Fields.TSJTYPEID, TSJType.Fields.TSJTYPENAME)
			If .TaxInterestID.HasValue Then .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxInterest.Fields.TSJTYPEID, True)
			If .TaxInterestID.HasValue Then .Form1099YNAnswerID_IsNotYes = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxInterest.Fields.FORM1099YNANSWERID_ISNOTYES, True)
			' For a new record, the flag is read from the selected answer's own row rather than
			' from the cache.
			If Not .TaxInterestID.HasValue AndAlso .Form1099YNAnswerIDComboBox.SelectedValue.HasValue Then .Form1099YNAnswerID_IsNotYes = RENNONOR.DataLayer.YNAnswer.Get(False, .Form1099YNAnswerIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(YNAnswer.Fields.ISNOTYES, True)
			' GetValueOrDefault treats a missing flag as False, so the label gets the asterisk
			' only when the answer is known to be other than yes.
			If .Form1099YNAnswerID_IsNotYes.GetValueOrDefault Then .InterestAmtTextBox_Label.Caption = "Interest Amt (USD): *" Else .InterestAmtTextBox_Label.Caption = "Interest Amt (USD): "
			If .TaxInterestID.HasValue Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxInterest.Fields.INCLSPOUSE_ISNO, True)
			' For a new record, this flag, the final-status flag and the version number each come
			' from a separate fetch of the parent tax return.
			If Not .TaxInterestID.HasValue AndAlso .TaxReturnID.HasValue Then .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
			If .TaxInterestID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxInterest.Fields.TAXRETURNSTATUSID_ISFINAL, True)
			If Not .TaxInterestID.HasValue AndAlso .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
			If .TaxInterestID.HasValue Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxInterest.Fields.VERSIONNO, True)
			If Not .TaxInterestID.HasValue AndAlso .TaxReturnID.HasValue Then .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(TaxReturn_Simple.Fields.VERSIONNO, True)

			Settings.WFSV.IsSuppressEvents = False
			' Values assigned during loading do not count as user edits.
			IsDirty = False

		End With

	End Sub

	Sub SetControlInitialValues()

	End Sub

	''' <summary>
	''' Collects one line for each amount below its box's MinValue, skipping empty boxes. For
	''' example, an interest amount of -5 with MinValue 0 adds one line, shows the list and returns
	''' False.
	''' </summary>
	Function Main_PreSave() As Boolean

		With _cfg.Fields
			Dim errors As New List(Of String)
			If Not .InterestAmtTextBox.Value Is Nothing AndAlso .InterestAmtTextBox.Value < .InterestAmtTextBox.MinValue Then errors.Add($"* Interest Amt (USD) is less than the minimum value ({.InterestAmtTextBox.MinValue})")
			If Not .TaxAmtTextBox.Value Is Nothing AndAlso .TaxAmtTextBox.Value < .TaxAmtTextBox.MinValue Then errors.Add($"* Tax Withheld (optional) is less than the minimum value ({.TaxAmtTextBox.MinValue})")
			If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)
			Main_PreSave = (errors.Count = 0)
		End With

	End Function

	''' <summary>
	''' A Nothing ID is sent for a new record; on success the returned value becomes the ID, so the
	''' next save acts on the same row.
	''' </summary>
	Function Main_Save() As Boolean

		With _cfg.Fields

			Dim result As ProcResult = RENNONOR.DataLayer.TaxInterest_US.Save(.TaxInterestID, .TaxReturnID, .BankNameTextBox.Value, .BankAccountNoTextBox.Value, .TSJTypeIDComboBox.SelectedValue, .Form1099YNAnswerIDComboBox.SelectedValue, .InterestAmtTextBox.Value, .TaxAmtTextBox.Value, Nothing, Nothing)

			If result.Success Then
				.TaxInterestID = result.ReturnValue : IsDirty = False
			Else
				If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
				MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
			End If

			' Recorded whether or not the save succeeded, so callers can react to a row-version
			' conflict.
			_cfg.HasRowVersionValidation = result.HasRowVersionValidation
			Return result.Success

		End With

	End Function

	''' <summary>
	''' Deletes by the current ID and returns True without a message on success; on failure it
	''' returns False after showing the error.
	''' </summary>
	Function Delete() As Boolean

		Dim result As ProcResult = RENNONOR.DataLayer.TaxInterest.Delete(_cfg.Fields.TaxInterestID, Nothing, Nothing)
		If result.Success Then Return True
		If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
		MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
		Return False

	End Function

End Class
End Namespace
