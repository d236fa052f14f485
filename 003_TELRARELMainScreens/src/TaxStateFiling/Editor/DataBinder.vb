' Moves one state filing record between the data layer and the editor's fields. RefreshControls,
' called from Configuration.Refresh, clears the fields on the first pass and takes the record ID
' from the spawn parameters. LoadScreenData then fetches that record into SCREENDATA.CacheItem,
' and the combo boxes are filled and selected from it. Without an ID the screen is adding a
' record, so the spouse and final-status flags come from the parent tax return. Main_Save and
' Delete call RENNONOR.DataLayer, show the user message on failure and keep IsDirty up to date.
Imports RalnoRo
Imports RalnoRo.WinForms
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers

Namespace TaxStateFiling.Editor

	Public Class DataBinder
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Cleared after a load or a successful save. While it is True, Configuration.Refresh
		''' reloads the controls from the data layer.
		''' </summary>
		Public Property IsDirty() As Boolean

#Region " Constructor "

		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub
#End Region

#Region " Load Screen Data "
		''' <summary>
		''' Throws ScreenDataException when the fetch fails or does not return a single row, passing
		''' a different flag for each case. With no ID it clears the cache item, so add mode starts
		''' empty.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .TaxStateFilingID.HasValue Then
					Dim cacheItem = RENNONOR.DataLayer.TaxStateFiling.Get(.TaxStateFilingID)
					If Not cacheItem.Success Then Throw New Common.Structures.ScreenDataException(cacheItem, False)
					If Not cacheItem.IsSingleRow Then Throw New Common.Structures.ScreenDataException(cacheItem, True)
					SCREENDATA.CacheItem = cacheItem
				Else
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub
#End Region

#Region " Refresh Controls "
		Public Sub RefreshControls()
			With _cfg.Fields
				' Suppression is switched off again on both normal exits: the early abort return
				' and the end of the method.
				Settings.WFSV.IsSuppressEvents = True
				If Not _cfg.IsInitialised Then
					.ClientID = Nothing
					.TaxReturnID = Nothing
					.TaxStateFilingID = Nothing
					.TSJTypeIDComboBox.SelectedValue = Nothing
					.USStateIDComboBox.SelectedValue = Nothing
					.InclSpouse_IsNo = False
					.TaxReturnStatusID_IsFinal = False
					' The ID comes from the spawn parameters only on the first pass. Later
					' refreshes keep the ID that Main_Save may have stored after saving a new
					' record.
					.TaxStateFilingID = _cfg.SpawnParameters.TaxStateFilingID
				End If
				LoadScreenData()
				' Stops before the cache item is read if loading has already aborted the screen.
				If _cfg.IsAbortAndClose Then
					Settings.WFSV.IsSuppressEvents = False
					Exit Sub
				End If

				If .TaxStateFilingID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxStateFiling.Fields.CLIENTID)

				If .TaxStateFilingID.HasValue Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxStateFiling.Fields.TAXRETURNID)

				' In add mode the parent tax return ID is taken from the spawn parameters, and
				' only on the first pass.
				If Not .TaxStateFilingID.HasValue AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

				' The lookup lists are fetched again on every refresh. A stored selection is
				' applied only when an existing filing is loaded.
				SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get()
				If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM, False)
				.TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, Silos.TSJType.Fields.TSJTYPEID, Silos.TSJType.Fields.TSJTYPENAME)
				If .TaxStateFilingID.HasValue Then .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxStateFiling.Fields.TSJTYPEID)

				SCREENDATA.USStateIDComboBox_CACHEITEM = RENNONOR.DataLayer.USState.Get(Nothing, True)
				If Not SCREENDATA.USStateIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.USStateIDComboBox_CACHEITEM, False)
				.USStateIDComboBox.Initialize(SCREENDATA.USStateIDComboBox_CACHEITEM.Data, Silos.USState.Fields.USSTATEID, Silos.USState.Fields.USSTATENAME)
				If .TaxStateFilingID.HasValue Then .USStateIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxStateFiling.Fields.USSTATEID)

				If .TaxStateFilingID.HasValue Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxStateFiling.Fields.INCLSPOUSE_ISNO)
				' A new filing reads its flags from the parent tax return. For example, a new
				' filing under a final return starts with TaxReturnStatusID_IsFinal set to True.
				If Not .TaxStateFilingID.HasValue AndAlso .TaxReturnID.HasValue Then .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO)

				If .TaxStateFilingID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxStateFiling.Fields.TAXRETURNSTATUSID_ISFINAL)
				If Not .TaxStateFilingID.HasValue AndAlso .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL)

				Settings.WFSV.IsSuppressEvents = False
				IsDirty = False
			End With
		End Sub
#End Region

		Public Sub SetControlInitialValues()

		End Sub

#Region " Data Save "

		Public Function Main_PreSave() As Boolean
			Dim Fields = _cfg.Fields
			Dim errorMessages = New List(Of String)
			If errorMessages.Count > 0 Then
				WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(VbNewLine, errorMessages))
			End If
			Return errorMessages.Count = 0
		End Function

		''' <summary>
		''' Sends the current ID (empty when adding) together with both combo selections. On success
		''' it keeps the returned ID, so later saves and deletes act on the stored record.
		''' </summary>
		Public Function Main_Save() As Boolean
			Dim Fields = _cfg.Fields
			Dim result = RENNONOR.DataLayer.TaxStateFiling.Save(Fields.TaxStateFilingID,
				Fields.TaxReturnID,
				Fields.TSJTypeIDComboBox.SelectedValue,
				Fields.USStateIDComboBox.SelectedValue)
			If result.Success Then
				Fields.TaxStateFilingID = result.ReturnValue
				IsDirty = False
			Else
				' Only failures that are not validation results are logged, but the user sees the
				' message in every failure case.
				If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
				WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
			End If

			' The row-version flag is copied to the configuration whether or not the save
			' succeeded.
			_cfg.HasRowVersionValidation = result.HasRowVersionValidation
			Return result.Success
		End Function

		''' <summary>
		''' Deletes by the current ID and returns True on success. On failure it logs non-validation
		''' errors and shows the user message. IsDirty is left unchanged.
		''' </summary>
		Public Function Delete() As Boolean
			'Try and delete the item.
			Dim result As Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxStateFiling.Delete(_cfg.Fields.TaxStateFilingID)

			If result.Success Then
				Return True
			Else
				if result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
				WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
				Return False
			End If
		End Function

#End Region

	End Class

End Namespace
