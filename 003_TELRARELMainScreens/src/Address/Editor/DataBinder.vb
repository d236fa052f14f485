' Moves address data between the data layer and the editor's controls. RefreshControls clears the
' fields on the first load and, when an AddressID is known, fetches the row through
' LoadScreenData. It fills both combo boxes from freshly fetched country and US state lists and
' copies each stored column into its field. Main_Save sends the field values back and keeps the
' returned ID. Results are cached in SCREENDATA, which Configuration.ShowScreen clears, and
' IsDirty is reset after each load and each successful save.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace Address.Editor

	Public Class DataBinder
		
		Private ReadOnly _cfg As Configuration
		Public Property IsDirty As Boolean = False
		
		
		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub
		
		'------------------------------------------------------------------------------------------------------------
		Private Sub LoadScreenData()
			'------------------------------------------------------------------------------------------------------------
			With _cfg.Fields
				' With an ID, the fetch must succeed and return exactly one row. A failed fetch
				' and a result that is not a single row both throw ScreenDataException, differing
				' in the second flag. Without an ID the cached item is cleared for a new address.
				If .AddressID.HasValue Then
					Dim result = Common.Helpers.RENNONOR.DataLayer.Address.Get(.AddressID, Nothing)
					If Not result.Success Then
						Throw New Common.Structures.ScreenDataException(result, False, False)
					ElseIf Not result.IsSingleRow Then
						Throw New Common.Structures.ScreenDataException(result, True, False)
					Else
						SCREENDATA.CacheItem = result
					End If
				Else
					SCREENDATA.CacheItem = Nothing
				End If

				'------------------------------------------------------------------------------------------------------------
			End With
		End Sub
		
		Public Sub RefreshControls()
			With _cfg.Fields

				' Suppression is switched off again at the abort exit below and at the end of the
				' fill.
				WFSV.IsSuppressEvents = True

				' First pass only: wipe every field and take AddressID from the spawn parameters.
				' Later refreshes keep the current AddressID, such as one Main_Save stored after a
				' save.
				If Not _cfg.IsInitialised Then
					.AddressID = Nothing			
					.ApartmentNo = Nothing			
					.IsUS = False			
					.PostcodeUrl = Nothing			
					.ShortAddress = Nothing			
			
					.CountryIDComboBox.SelectedValue = Nothing						  
					.CountyTextBox.Value = Nothing 
					.PostCodeTextBox.Value = Nothing 
					.StreetAddressTextBox.Value = Nothing 
					.TownTextBox.Value = Nothing 
					.USStateIDComboBox.SelectedValue = Nothing			
		
					.AddressID = _cfg.SpawnParameters.AddressID
				End If

				' A failed fetch throws from here and is handled by Refresh's catch.
				LoadScreenData()

				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If


				'------------------------------------------------------------------------------------------------------------
				If .AddressID.HasValue Then .ApartmentNo = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.APARTMENTNO, True)
				' IsUS comes from the stored row when an ID exists. For a new address it comes
				' from the spawn parameters on the first pass, and on later passes it keeps its
				' current value.
				If .AddressID.HasValue Then .IsUS = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.Address.Fields.ISUS, True)
					If Not .AddressID.HasValue AndAlso Not _cfg.IsInitialised Then .IsUS = _cfg.SpawnParameters.IsUS 	
				'------------------------------------------------------------------------------------------------------------
				If .AddressID.HasValue Then .PostcodeUrl = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.POSTCODEURL, True)
				'------------------------------------------------------------------------------------------------------------
				If .AddressID.HasValue Then .ShortAddress = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.SHORTADDRESS, True)
				'------------------------------------------------------------------------------------------------------------
				SCREENDATA.CountryIDComboBox_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.Country.Get(Nothing, False, False, True, Nothing)
				' The country list is fetched and the combo box reinitialised on every refresh,
				' before SelectedValue is set, so the stored country ID has an item to match.
				If Not SCREENDATA.CountryIDComboBox_CACHEITEM.Success Then
					Throw New Common.Structures.ScreenDataException(SCREENDATA.CountryIDComboBox_CACHEITEM, False, False)
				Else
					.CountryIDComboBox.Initialize(SCREENDATA.CountryIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Country.Fields.COUNTRYID, Common.DAL.Silos.Country.Fields.COUNTRYNAME)
				End If
				If .AddressID.HasValue Then .CountryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Address.Fields.COUNTRYID, True)
				'------------------------------------------------------------------------------------------------------------
				If .AddressID.HasValue Then .CountyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.COUNTY, True)
				'------------------------------------------------------------------------------------------------------------
				If .AddressID.HasValue Then .PostCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.POSTCODE, True)
				'------------------------------------------------------------------------------------------------------------
				If .AddressID.HasValue Then .StreetAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.STREETADDRESS, True)
				'------------------------------------------------------------------------------------------------------------
				If .AddressID.HasValue Then .TownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.TOWN, True)
				'------------------------------------------------------------------------------------------------------------
				SCREENDATA.USStateIDComboBox_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.USState.Get(Nothing, False, Nothing)
				' Same pattern as the country list: fetch, fail with ScreenDataException,
				' otherwise initialise before selecting the stored state ID.
				If Not SCREENDATA.USStateIDComboBox_CACHEITEM.Success Then
					Throw New Common.Structures.ScreenDataException(SCREENDATA.USStateIDComboBox_CACHEITEM, False, False)
				Else
					.USStateIDComboBox.Initialize(SCREENDATA.USStateIDComboBox_CACHEITEM.Data, Common.DAL.Silos.USState.Fields.USSTATEID, Common.DAL.Silos.USState.Fields.USSTATENAME)
				End If
				If .AddressID.HasValue Then .USStateIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Address.Fields.USSTATEID, True)
				'------------------------------------------------------------------------------------------------------------

				WFSV.IsSuppressEvents = False

				' The values just loaded become the baseline for detecting unsaved changes.
				IsDirty = False
			End With
		End Sub
		
		Public Sub SetControlInitialValues()
			'------------------------------------------------------------------------------------------------------------
		End Sub
		
		''' <summary>
		''' Returns Nothing for a new address, since ShortAddress is only read from the row when an
		''' ID exists.
		''' </summary>
		Public Function GetScreenSubTitle() As String 
			With _cfg.Fields
				Return .ShortAddress	
			End With
		End Function
		
		''' <summary>
		''' Returns True when no validation messages were collected; any collected messages are
		''' shown together, one per line.
		''' </summary>
		Public Function Main_PreSave() As Boolean
			'------------------------------------------------------------------------------------------------------------
			Dim ValidationErrors As New List(Of String)
			With _cfg.Fields

			End With

			If ValidationErrors.Count > 0 Then
				MessageBoxHelper.ShowOK(String.Join(vbNewLine, ValidationErrors), False)
			End If

			'------------------------------------------------------------------------------------------------------------
			Return ValidationErrors.Count = 0
		End Function
		
		''' <summary>
		''' AddressID is passed as it stands, Nothing for an address not yet stored. On success the
		''' returned value becomes the AddressID, so a later Save or Refresh works on the stored
		''' row.
		''' </summary>
		Public Function Main_Save() As Boolean 
			'------------------------------------------------------------------------------------------------------------
			Dim result As Common.DAL.Framework.ProcResult

			With _cfg.Fields
				result = Common.Helpers.RENNONOR.DataLayer.Address.Save(.AddressID, _
						.TownTextBox.Value, _
						.CountyTextBox.Value, _
						.USStateIDComboBox.SelectedValue, _
						.PostCodeTextBox.Value, _
						.CountryIDComboBox.SelectedValue, _
						Nothing, _
						.ApartmentNo, _
						.StreetAddressTextBox.Value, _
						Nothing)

				If result.Success Then
					.AddressID = result.ReturnValue
					IsDirty = False
				Else
					' Only non-validation failures are logged, but every failure shows the user
					' its message.
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
				End If
		
				' Copied whether or not the save succeeded, so the configuration always holds the
				' latest result's flag.
				_cfg.HasRowVersionValidation = result.HasRowVersionValidation
			End With
			Return result.Success
			'------------------------------------------------------------------------------------------------------------
		End Function
		
    End Class

End Namespace
