' Binds one tax household record to the editor's fields held in the shared configuration.
' RefreshControls clears the fields on first use, has LoadScreenData fetch the record into
' SCREENDATA, then fills each field and both lookup combo boxes while events are suppressed.
' Main_PreSave checks the day count, Main_Save writes the fields back and keeps the returned ID,
' and Delete removes the record by that ID. Save and Delete show failures in a message box and log
' only the ones that are not validation errors.
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Silos


Namespace TaxHousehold.Editor

	Public Class DataBinder

		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Cleared by the constructor, by RefreshControls and by a successful Main_Save; nothing in
		''' this class sets it to True.
		''' </summary>
		Public Property IsDirty As Boolean = False


		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub


		''' <summary>
		''' With no ID, SCREENDATA.CacheItem becomes Nothing so a new record starts empty. With an
		''' ID, a failed fetch or a result that is not a single row throws ScreenDataException
		''' instead of binding partial data.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .TaxHouseholdID IsNot Nothing Then
					Dim cacheItem As CacheItem = RENNONOR.DataLayer.TaxHousehold.Get(.TaxHouseholdID)
					If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
					If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)
					SCREENDATA.CacheItem = cacheItem
				Else
					SCREENDATA.CacheItem = CType(Nothing, CacheItem)
				End If
			End With
		End Sub


		''' <summary>
		''' Each read of SCREENDATA.CacheItem below is guarded by TaxHouseholdID IsNot Nothing,
		''' because the cache item is Nothing for a new record.
		''' </summary>
		Public Sub RefreshControls()

			With _cfg.Fields

				' Assigning values here should not fire change handlers, so events stay suppressed
				' until the end of binding and are also restored before the early exit.
				RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

				' Only the first refresh clears the fields and takes the ID from the spawn
				' parameters. A later refresh keeps the current TaxHouseholdID, so after a new
				' record is saved it reloads that record.
				If Not _cfg.IsInitialised Then

					.HasProformaData = False

					.HouseholdMemberName = Nothing

					.TaxHouseholdID = Nothing

					.TaxReturnID = Nothing

					.EndDateDatePicker.Value = Nothing

					.FirstNameTextBox.Value = Nothing

					.HouseholdDaysTextBox.Value = Nothing

					.LastNameTextBox.Value = Nothing

					.OtherRelationshipTextTextBox.Value = Nothing

					.StartDateDatePicker.Value = Nothing

					.TaxRelationshipIDComboBox.SelectedValue = Nothing

					.TSJTypeIDComboBox.SelectedValue = Nothing

					.InclSpouse_IsNo = False

					.TaxReturnStatusID_IsFinal = False

					.VersionNo = Nothing


					.TaxHouseholdID = _cfg.SpawnParameters.TaxHouseholdID

				End If

				LoadScreenData()
				
				' Leaves without binding any values when the configuration asks to abort.
				If _cfg.IsAbortAndClose() Then
					RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
					Exit Sub
				End If

				If .TaxHouseholdID IsNot Nothing Then
					.HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxHousehold.Fields.HASPROFORMADATA, True)
				End If

				If .TaxHouseholdID IsNot Nothing Then
					.HouseholdMemberName = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxHousehold.Fields.HOUSEHOLDMEMBERNAME, True)
				End If

				If .TaxHouseholdID IsNot Nothing Then
					.TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxHousehold.Fields.TAXRETURNID, True)
				End If

				'Default from Supplied Spawn Parameter
				If .TaxHouseholdID Is Nothing AndAlso Not _cfg.IsInitialised Then
					.TaxReturnID = _cfg.SpawnParameters.TaxReturnID
				End If

				If .TaxHouseholdID IsNot Nothing Then
					.EndDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.TaxHousehold.Fields.ENDDATE, True)
				End If

				If .TaxHouseholdID IsNot Nothing Then
					.FirstNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxHousehold.Fields.FIRSTNAME, True)
				End If

				If .TaxHouseholdID IsNot Nothing Then
					.HouseholdDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxHousehold.Fields.HOUSEHOLDDAYS, True)
				End If

				If .TaxHouseholdID IsNot Nothing Then
					.LastNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxHousehold.Fields.LASTNAME, True)
				End If

				If .TaxHouseholdID IsNot Nothing Then
					.OtherRelationshipTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxHousehold.Fields.OTHERRELATIONSHIPTEXT, True)
				End If

				If .TaxHouseholdID IsNot Nothing Then
					.StartDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.TaxHousehold.Fields.STARTDATE, True)
				End If

				' The lookup list is reloaded on each refresh and the combo box initialised before
				' SelectedValue is set, so the stored ID can match an item in the list.
				SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxRelationship.Get()
				If Not SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM)
				.TaxRelationshipIDComboBox.Initialize(SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM.Data, DAL.Silos.TaxRelationship.Fields.TAXRELATIONSHIPID, DAL.Silos.TaxRelationship.Fields.TAXRELATIONSHIPNAME)

				If .TaxHouseholdID IsNot Nothing Then
					.TaxRelationshipIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxHousehold.Fields.TAXRELATIONSHIPID, True)
				End If

				SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get()
				If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM)
				.TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, DAL.Silos.TSJType.Fields.TSJTYPEID, DAL.Silos.TSJType.Fields.TSJTYPENAME)

				If .TaxHouseholdID IsNot Nothing Then
					.TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxHousehold.Fields.TSJTYPEID, True)
				End If

				If .TaxHouseholdID IsNot Nothing Then
					.InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxHousehold.Fields.INCLSPOUSE_ISNO, True)
				' A new household with a tax return takes the spouse flag, the final-status flag
				' and the version number from that return instead; each of the three branches
				' fetches the return separately. With neither ID the values stay as set earlier.
				ElseIf .TaxReturnID IsNot Nothing Then

					.InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID). _
					 GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
				End If

				If .TaxHouseholdID IsNot Nothing Then
					.TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxHousehold.Fields.TAXRETURNSTATUSID_ISFINAL, True)
				ElseIf .TaxReturnID IsNot Nothing Then

					.TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID). _
					 GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
				End If

				If .TaxHouseholdID IsNot Nothing Then
					.VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxHousehold.Fields.VERSIONNO, True)
				ElseIf .TaxReturnID IsNot Nothing Then

					.VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID). _
					 GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO, True)
				End If

				RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

			End With

			' Binding values is not an edit, so the screen starts clean.
			IsDirty = False

		End Sub


		''' <summary>
		''' Copies the current dates as initial values, so it only reflects the loaded record when
		''' called after RefreshControls.
		''' </summary>
		Public Sub SetControlInitialValues()
			With _cfg.Fields
				.EndDateDatePicker.InitialValue = .EndDateDatePicker.Value
				.StartDateDatePicker.InitialValue = .StartDateDatePicker.Value
			End With
		End Sub


		''' <summary>
		''' Nothing for a new record, because HouseholdMemberName is only read from an existing one.
		''' </summary>
		Public Function GetScreenSubTitle() As String
			Return _cfg.Fields.HouseholdMemberName
		End Function


		''' <summary>
		''' An empty day count passes. For example, if MinValue is 1 and the value is 0, the message
		''' reads "* No of Days is less than the minimum value (1)" and the function returns False.
		''' </summary>
		Public Function Main_PreSave() As Boolean

			With _cfg.Fields

				Dim lstValidationError As New List(Of String)

				If .HouseholdDaysTextBox.Value IsNot Nothing AndAlso _
				   .HouseholdDaysTextBox.Value < .HouseholdDaysTextBox.MinValue Then
					lstValidationError.Add($"* No of Days is less than the minimum value ({ .HouseholdDaysTextBox.MinValue})")
				End If

				If lstValidationError.Count > 0 Then
					MessageBoxHelper.ShowOK(String.Join(vbNewLine, lstValidationError), False)
				End If

				Return (lstValidationError.Count = 0)

			End With

		End Function


		Public Function Main_Save() As Boolean

			With _cfg.Fields

				' The arguments are positional. The two Nothing values fill parameters this screen
				' does not bind.
				Dim x As ProcResult = RENNONOR.DataLayer.TaxHousehold.Save( _
					.TaxHouseholdID,
					.TaxReturnID,
					.TSJTypeIDComboBox.SelectedValue,
					.FirstNameTextBox.Value,
					.LastNameTextBox.Value,
					.TaxRelationshipIDComboBox.SelectedValue,
					.OtherRelationshipTextTextBox.Value,
					.HouseholdDaysTextBox.Value,
					Nothing,
					.EndDateDatePicker.Value,
					.StartDateDatePicker.Value,
					Nothing
				)

				If x.Success Then
					' The returned value becomes the ID, so a new record is treated as existing
					' from here on.
					.TaxHouseholdID = x.ReturnValue
					IsDirty = False
				Else
					If x.IsNotValidation Then
						MainForm.LogScreenProcResultError(x)
					End If
					MessageBoxHelper.ShowOK(x.UserErrorMessage)
				End If

				' Recorded whether the save succeeded or failed.
				_cfg.HasRowVersionValidation = x.HasRowVersionValidation

				Return x.Success

			End With

		End Function


		''' <summary>
		''' Returns False after showing the error message, and logs the error only when it is not a
		''' validation error.
		''' </summary>
		Public Function [Delete]() As Boolean

			Dim x As ProcResult = RENNONOR.DataLayer.TaxHousehold.Delete(_cfg.Fields.TaxHouseholdID)

			If x.Success Then
				Return True
			Else
				If x.IsNotValidation Then
					MainForm.LogScreenProcResultError(x)
				End If
				MessageBoxHelper.ShowOK(x.UserErrorMessage)
				Return False
			End If

		End Function


	End Class

End Namespace
