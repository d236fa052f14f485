' Moves one advance child tax credit record between the data layer and the editor's fields.
' RefreshControls loads the row into the shared SCREENDATA cache through LoadScreenData, then
' copies its columns into the fields. Main_PreSave checks the amount, Main_Save writes the fields
' back and keeps the returned ID, and Delete removes the row. IsDirty is cleared after a refresh
' or a successful save.
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace TaxAdvanceChildTaxCredit.Editor
Public Class DataBinder
	Private ReadOnly _cfg As Configuration
	Public Property IsDirty As Boolean = False

	Sub New(configuration As Configuration)
		_cfg = configuration
		Me._IsDirty = False
	End Sub

	''' <summary>
	''' With an ID, fetches the row into the shared cache and throws unless the fetch succeeds with
	''' a single row; without an ID, which means an add, the cache is cleared.
	''' </summary>
	Private Sub LoadScreenData()
		With _cfg.Fields
			If .TaxAdvanceChildTaxCreditID.HasValue Then
				Dim cacheItem As DAL.Framework.CacheItem
				cacheItem = Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit _
					.Get(.TaxAdvanceChildTaxCreditID, Nothing)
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
			' Event suppression stays raised for the whole load and is lowered on both exits,
			' which is why the abort branch resets it before leaving.
			WFSV.IsSuppressEvents = True

			' Only the first refresh clears the fields and takes the ID from the spawn parameters;
			' later refreshes keep the current ID, so after a save they reload the saved row.
			If Not _cfg.IsInitialised Then
				.ClientID = Nothing
				.TaxAdvanceChildTaxCreditID = Nothing
				.TaxReturnID = Nothing
				.CreditAmtTextBox.Value = Nothing
				.CreditDateDatePicker.Value = Nothing
				.TaxReturnStatusID_IsFinal = False

				'SPAWN PARAMETERS (part 1/3)
				.TaxAdvanceChildTaxCreditID = _cfg.SpawnParameters.TaxAdvanceChildTaxCreditID
			End If

			'SCREEN DATA (DataBind Controls)
			Call LoadScreenData()

			'ABORT POINT 
			If _cfg.IsAbortAndClose Then
				WFSV.IsSuppressEvents = False
				Exit Sub
			End If

			If .TaxAdvanceChildTaxCreditID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxAdvanceChildTaxCredit.Fields.CLIENTID, _
				True)  'Lookup for screen only
			If .TaxAdvanceChildTaxCreditID.HasValue Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxAdvanceChildTaxCredit.Fields.TAXRETURNID, _
				True)
			' A new record takes its tax return from the spawn parameters, and only on the first
			' refresh; an existing record takes it from the cached row.
			If Not .TaxAdvanceChildTaxCreditID.HasValue AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID 'SPAWN PARAMETERS (part 2/3)
			If .TaxAdvanceChildTaxCreditID.HasValue Then .CreditAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.TaxAdvanceChildTaxCredit.Fields.CREDITAMT, _
				True)
			If .TaxAdvanceChildTaxCreditID.HasValue Then .CreditDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.TaxAdvanceChildTaxCredit.Fields.CREDITDATE, _
				True)
			If .TaxAdvanceChildTaxCreditID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxAdvanceChildTaxCredit.Fields.TAXRETURNSTATUSID_ISFINAL, _
				True)  'Lookup for screen only
			' A new record has no cached row, so the final flag is read from the parent tax
			' return; with no tax return it keeps its earlier value.
			If Not .TaxAdvanceChildTaxCreditID.HasValue AndAlso .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = CType(Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing), DAL.Framework.CacheItem).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, _
				True)

			WFSV.IsSuppressEvents = False
			Me._IsDirty = False
		End With
	End Sub

	Public Sub SetControlInitialValues()
		With _cfg.Fields
			.CreditDateDatePicker.InitialValue = .CreditDateDatePicker.Value
		End With
	End Sub

	Public Function Main_PreSave() As Boolean
		With _cfg.Fields
			Dim errors As New List(Of String)

			' An empty amount passes. If MinValue were 0, an entry of -5 adds a message; all
			' messages are shown together, and True is returned only with none.
			If Not (.CreditAmtTextBox.Value) Is Nothing AndAlso (.CreditAmtTextBox.Value) < .CreditAmtTextBox.MinValue Then errors.Add($"* Amount Received (USD) is less than the minimum value ({ .CreditAmtTextBox.MinValue})")

			If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)
			Return errors.Count = 0
		End With
	End Function

	Public Function Main_Save() As Boolean
		With _cfg.Fields
			Dim result As DAL.Framework.ProcResult
			result = Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.Save( _
						 .TaxAdvanceChildTaxCreditID, _
						 .TaxReturnID, _
						 .CreditAmtTextBox.Value, _
						 .CreditDateDatePicker.Value, _
						 Nothing, _
						 Nothing _
					 )

			If result.Success Then
				' The returned value becomes the ID, so a saved add turns into an edit of the new
				' row.
				.TaxAdvanceChildTaxCreditID = result.ReturnValue
				Me._IsDirty = False
			Else
				' Non-validation failures are logged as well as shown; validation failures are
				' only shown.
				If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
				MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
			End If

			' Copied whether or not the save succeeded, so the caller can check for a row version
			' result.
			_cfg.HasRowVersionValidation = result.HasRowVersionValidation
			Return result.Success
		End With
	End Function

	Public Function Delete() As Boolean
		With _cfg.Fields
			Dim result As DAL.Framework.ProcResult
			result = Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.Delete( _
						 .TaxAdvanceChildTaxCreditID, _
						 Nothing, _
						 Nothing _
					 )

			If result.Success Then
				Return True
			Else
				If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
				MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				Return False
			End If
		End With
	End Function

End Class
End Namespace
