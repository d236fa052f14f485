' Binds a single tax return record and its lookup lists to the screen controls in the
' configuration's Fields, and writes edits back through the data layer. RefreshControls is the
' main load path: on first use it resets every control, then calls LoadScreenData to fill
' SCREENDATA.CacheItem, then copies each column into a control or state value, but only when a
' TaxReturnID exists. The two grid refresh methods reload their row data and merge back any rows
' that the last grid save left in ErrorData. The PreSave functions check minimum values before the
' matching Save functions send values to the data layer, and IsDirty is cleared after a successful
' load or save.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports Security = RalnoRo.WinForms.Security


Namespace TaxReturn.Details
	''' <summary>
	''' Holds no screen data of its own apart from the dirty flag. Every read and write goes through
	''' the Configuration passed in, its Fields, and shared cache holders such as SCREENDATA and the
	''' grid _DATA objects.
	''' </summary>
	Public Class DataBinder

		''' <summary>
		''' Shared configuration for the screen. It supplies Fields (controls and state values),
		''' SpawnParameters, the IsInitialised and IsAbortAndClose flags, and SetAbortAndClose,
		''' which the error handlers call.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Cleared at the end of RefreshControls and after a successful Main_Save or Filing_Save.
		''' The grids keep their own dirty state in their IsDirty property, which this flag does not
		''' cover.
		''' </summary>
		Public Property IsDirty As Boolean = False

		''' <summary>
		''' Only stores the configuration. No data is read until RefreshControls or one of the grid
		''' refresh methods is called.
		''' </summary>
		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub


		''' <summary>
		''' Fetches the tax return row for Fields.TaxReturnID into SCREENDATA.CacheItem. A failed
		''' query, or a result that is not exactly one row, throws ScreenDataException. That way the
		''' later GetSingleValue reads in RefreshControls only run against a single-row cache item.
		''' With no TaxReturnID the cache item is set to Nothing instead.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .TaxReturnID.HasValue Then
					Dim screenCacheItem As CacheItem = RENNONOR.DataLayer.TaxReturn.Get(.TaxReturnID)
					If Not screenCacheItem.Success Then
						' A failed query is reported with the cache item alone, so its error
						' details travel with the exception.
						Throw New ScreenDataException(screenCacheItem)
					ElseIf Not screenCacheItem.IsSingleRow Then
						' The second argument True marks the case where the query succeeded but
						' returned zero or several rows.
						Throw New ScreenDataException(screenCacheItem, True)
					End If
					' Replaces any cache item from an earlier refresh, so a reload after saving
					' reads the stored values.
					SCREENDATA.CacheItem = screenCacheItem
				Else
					' After this branch GetSingleValue must not be called. RefreshControls
					' therefore checks TaxReturnID.HasValue before every read from the cache item.
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub

		''' <summary>
		''' Reloads the whole screen with events suppressed, so that assigning values and combo
		''' lists does not run change handlers. On the first call (IsInitialised False) every value
		''' is reset and TaxReturnID is taken from the spawn parameters. After LoadScreenData, each
		''' control is filled from the cache item only when a TaxReturnID exists, so a new record
		''' keeps its reset values. Each lookup combo gets its list before its SelectedValue,
		''' because a value can only be selected from a list already in place. Exceptions from the
		''' data layer are not caught here; they propagate to the caller.
		''' </summary>
		Public Sub RefreshControls()

			With _cfg.Fields

				' Both normal exits turn this off again: the early abort exit and the end of the
				' method.
				WFSV.IsSuppressEvents = True

				' The reset runs only before the screen is initialised. On later refreshes the
				' current control values stay in place until the cache item overwrites them. A
				' later refresh with no TaxReturnID therefore keeps whatever the controls already
				' show.
				If Not _cfg.IsInitialised Then
					' Set the predicted control values
					.CCHExportStatusID_HasNoError = False
					' Status flags start False, while IDs, names and text values start Nothing,
					' giving the screen a blank state for a new tax return.
					.CCHExportStatusID_IsAllExportSuccess = False
					.CCHExportStatusID_IsExportFailed = False
					.CCHExportStatusID_IsExportSuccess = False
					.CCHExportStatusID_IsExportWithWarning = False
					.CCHExportStatusID_IsReadyToSendToCCH = False
					.CCHExportTrafficLightID = Nothing
					.ClientID = Nothing
					.ClientRef = Nothing
					.HasNoMaritalStatus = False
					.HasNotExportProjectLastYear = False
					.HasProformaData = False
					.IsCancelled = False
					.IsClientSentToCCH = False
					.IsComplete = False
					.IsConfirmed = False
					.IsNotCancelled = False
					.IsNotComplete = False
					.IsNotConfirmed = False
					.IsNotReadyToSendToCCH = False
					.IsNotValidNationality = False
					.IsTrainingOffice = False
					' TaxReturnID is cleared here and set again from the spawn parameters at the
					' end of this block, so the reset does not lose an ID that was passed in.
					.TaxReturnID = Nothing
					.TaxReturnShortName = Nothing
					.TaxReturnStatusID_IsCancelled = False
					.TaxReturnStatusID_IsComplete = False
					.TaxReturnStatusID_IsFFEligibilityReview = False
					.TaxReturnStatusID_IsFrontLoadReviewPassed = False
					.TaxReturnStatusID_IsFrontLoadReviewRequired = False
					.TaxReturnStatusID_IsInFrontLoadReview = False
					.TaxReturnStatusID_IsOpen = False
					.TaxReturnStatusID_IsProformaPending = False
					.TaxReturnStatusID_IsRejected = False
					.TrafficLightID = Nothing
					.AddedDateTimeTextBox.Value = Nothing
					.AdminUserDisplayNameTextBox.Value = Nothing
					.CalcFFEligibilityReviewStatusNameTextBox.Value = Nothing
					.CalcFrontLoadReviewStatusNameTextBox.Value = Nothing
					.CCHBusinessUnitNameTextBox.Value = Nothing
					.CCHConfigurationSetNameTextBox.Value = Nothing
					.CCHExportStatusNameTextBox.Value = Nothing
					.CCHOfficeNameTextBox.Value = Nothing
					.CCHReturnGroupNameTextBox.Value = Nothing
					.CCHReturnIDTextBox.Value = Nothing
					.CCHReturnVersionTextBox.Value = Nothing
					.ClientFullNameTextBox.Value = Nothing
					.ConfirmedDateTimeTextBox.Value = Nothing
					.CountryNameTextBox.Value = Nothing
					' Combos are cleared through SelectedValue only. Their lists are assigned
					' further down, after LoadScreenData.
					.FFEligibilityReviewStatusIDComboBox.SelectedValue = Nothing
					.FrontLoaderUIDComboBox.SelectedValue = Nothing
					.FrontLoadReviewStatusIDComboBox.SelectedValue = Nothing
					.MissingInfoNotesTextBox.Value = Nothing
					.OfficeNameTextBox.Value = Nothing
					.SalesPersonUserDisplayNameTextBox.Value = Nothing
					.SentToCCHTextTextBox.Value = Nothing
					.SignerUserDisplayNameTextBox.Value = Nothing
					.TaxContactUserDisplayNameTextBox.Value = Nothing
					.TaxReturnNotesTextBox.Value = Nothing
					.TaxReturnStatusNameTextBox.Value = Nothing
					.TaxReturnTypeFullNameTextBox.Value = Nothing
					.TaxYearTextBox.Value = Nothing
					' PrevProjectComplexityID and ProjectComplexityID are state values rather than
					' controls. Both are reset here and both are later loaded from the same
					' column.
					.PrevProjectComplexityID = Nothing
					.ProjectComplexityID = Nothing
					.BFR_YNAnswerNameTextBox.Value = Nothing
					.CalcChildTaxCreditStatusNameTextBox.Value = Nothing
					.CalcFilingStatusNameTextBox.Value = Nothing
					.CalcForeignTaxStatusNameTextBox.Value = Nothing
					.CalcResidenceStatusNameTextBox.Value = Nothing
					.CalcSpouseForeignTaxStatusNameTextBox.Value = Nothing
					.CalcSpouseResidenceStatusNameTextBox.Value = Nothing
					.CapitalGainQtyTextBox.Value = Nothing
					.CapitalGainYNAnswerIDComboBox.SelectedValue = Nothing
					.ChildTaxCreditNotesTextBox.Value = Nothing
					.ChildTaxCreditStatusIDComboBox.SelectedValue = Nothing
					.CompositeMaritalStatusTextTextBox.Value = Nothing
					.FBARQtyTextBox.Value = Nothing
					.FBARYNAnswerIDComboBox.SelectedValue = Nothing
					.FEIEYear1TextBox.Value = Nothing
					.FilingNotesTextBox.Value = Nothing
					.FilingStatusIDComboBox.SelectedValue = Nothing
					.ForeignTaxNotesTextBox.Value = Nothing
					.ForeignTaxStatusIDComboBox.SelectedValue = Nothing
					.Form3520QtyTextBox.Value = Nothing
					.Form3520YNAnswerIDComboBox.SelectedValue = Nothing
					.Form5471QtyTextBox.Value = Nothing
					.Form5471YNAnswerIDComboBox.SelectedValue = Nothing
					.Form8621QtyTextBox.Value = Nothing
					.Form8621YNAnswerIDComboBox.SelectedValue = Nothing
					.Form8858QtyTextBox.Value = Nothing
					.Form8858YNAnswerIDComboBox.SelectedValue = Nothing
					.Form8865QtyTextBox.Value = Nothing
					.Form8865YNAnswerIDComboBox.SelectedValue = Nothing
					.Form8938QtyTextBox.Value = Nothing
					.Form8938YNAnswerIDComboBox.SelectedValue = Nothing
					.FTCPaymentTypeIDComboBox.SelectedValue = Nothing
					.GreenCard_YNAnswerNameTextBox.Value = Nothing
					.HasChildTaxCreditQualifyingDependent_YNAnswerNameTextBox.Value = Nothing
					.HasHeadOfHouseholdQualifyingDependent_YNAnswerNameTextBox.Value = Nothing
					.InclSpouse_YNAnswerNameTextBox.Value = Nothing
					.IRSConsent2_YNAnswerNameTextBox.Value = Nothing
					' Check boxes are reset to False, unlike the text and combo controls around
					' them, which are cleared to Nothing.
					.IsStreamlineProcessCheckBox.IsChecked = False
					.IsTreatyResourcingCheckBox.IsChecked = False
					.NationalityFullNameTextBox.Value = Nothing
					.NationalityIsBFRApproved_YNAnswerNameTextBox.Value = Nothing
					.NonUSDaysFullTextTextBox.Value = Nothing
					.NonUSEmployment_YNAnswerNameTextBox.Value = Nothing
					.NonUSSelfEmployment_YNAnswerNameTextBox.Value = Nothing
					.NonUSUSDTaxAmtTextBox.Value = Nothing
					.OtherParticularsNotesTextBox.Value = Nothing
					.ProjectComplexityNameTextBox.Value = Nothing
					.ProjectTypeIDComboBox.SelectedValue = Nothing
					.RentalPropertyQtyTextBox.Value = Nothing
					.RentalPropertyYNAnswerIDComboBox.SelectedValue = Nothing
					.ResidenceNotesTextBox.Value = Nothing
					.ResidenceStatusIDComboBox.SelectedValue = Nothing
					.SBFR_YNAnswerNameTextBox.Value = Nothing
					.SelfEmploymentQtyTextBox.Value = Nothing
					.SelfEmploymentYNAnswerIDComboBox.SelectedValue = Nothing
					.SpouseAmericanOrGreenCard_YNAnswerNameTextBox.Value = Nothing
					.SpouseFEIEYearTextBox.Value = Nothing
					.SpouseForeignTaxStatusIDComboBox.SelectedValue = Nothing
					.SpouseNationalityIsBFRApproved_YNAnswerNameTextBox.Value = Nothing
					.SpouseNonUSDaysFullTextTextBox.Value = Nothing
					.SpouseNonUSUSDTaxAmtTextBox.Value = Nothing
					.SpouseResidenceStatusIDComboBox.SelectedValue = Nothing
					.SpouseUSDepartureDateTextBox.Value = Nothing
					.SUSR_YNAnswerNameTextBox.Value = Nothing
					.USDepartureDate1TextBox.Value = Nothing
					.USEmployment_YNAnswerNameTextBox.Value = Nothing
					.USR_YNAnswerNameTextBox.Value = Nothing
					.USRetirement_YNAnswerNameTextBox.Value = Nothing
					.USSelfEmployment_YNAnswerNameTextBox.Value = Nothing
					.CCHResponseTextTextBox.Value = Nothing

					' Read only on the first refresh. A Nothing value means the screen opens for a
					' new tax return, and LoadScreenData then leaves the cache item empty. Later
					' refreshes use whatever TaxReturnID is current, such as the one stored by
					' Main_Save.
					.TaxReturnID = _cfg.SpawnParameters.TaxReturnID

				End If

				' Must run after TaxReturnID is settled above and before any GetSingleValue call,
				' because those calls read the SCREENDATA.CacheItem that this call replaces.
				LoadScreenData()

				' When the abort flag is already set on the configuration, the method stops before
				' touching any control, re-enabling events first.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If

				' Every scalar column follows the same pattern. It is read only when a TaxReturnID
				' exists, with the type given by the GetSingleValue generic argument: Boolean for
				' flags, Integer? for IDs and counts, String for text, and Date? or Decimal? where
				' used. Without the guard, the read would go to a cache item that LoadScreenData
				' set to Nothing.
				If .TaxReturnID.HasValue Then
					.CCHExportStatusID_HasNoError = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.CCHEXPORTSTATUSID_HASNOERROR)
				End If

				If .TaxReturnID.HasValue Then
					.CCHExportStatusID_IsAllExportSuccess = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.CCHEXPORTSTATUSID_ISALLEXPORTSUCCESS)
				End If

				If .TaxReturnID.HasValue Then
					.CCHExportStatusID_IsExportFailed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.CCHEXPORTSTATUSID_ISEXPORTFAILED)
				End If

				If .TaxReturnID.HasValue Then
					.CCHExportStatusID_IsExportSuccess = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.CCHEXPORTSTATUSID_ISEXPORTSUCCESS)
				End If

				If .TaxReturnID.HasValue Then
					.CCHExportStatusID_IsExportWithWarning = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.CCHEXPORTSTATUSID_ISEXPORTWITHWARNING)
				End If

				If .TaxReturnID.HasValue Then
					.CCHExportStatusID_IsReadyToSendToCCH = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.CCHEXPORTSTATUSID_ISREADYTOSENDTOCCH)
				End If

				If .TaxReturnID.HasValue Then
					' Read as Integer? so that the traffic light value can hold Nothing as well as
					' an ID.
					.CCHExportTrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.CCHEXPORTTRAFFICLIGHTID)
				End If

				If .TaxReturnID.HasValue Then
					' ClientID and ClientRef are kept as state values on Fields rather than shown
					' in a text box, and neither is sent by the save methods here.
					.ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.CLIENTID)
				End If

				If .TaxReturnID.HasValue Then
					.ClientRef = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.CLIENTREF)
				End If

				If .TaxReturnID.HasValue Then
					.HasNoMaritalStatus = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.HASNOMARITALSTATUS)
				End If

				If .TaxReturnID.HasValue Then
					.HasNotExportProjectLastYear = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.HASNOTEXPORTPROJECTLASTYEAR)
				End If

				If .TaxReturnID.HasValue Then
					.HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.HASPROFORMADATA)
				End If

				If .TaxReturnID.HasValue Then
					' IsCancelled and IsNotCancelled are read from two separate columns rather
					' than one being derived from the other. The Complete and Confirmed pairs
					' below work the same way.
					.IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.ISCANCELLED)
				End If

				If .TaxReturnID.HasValue Then
					.IsClientSentToCCH = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.ISCLIENTSENTTOCCH)
				End If

				If .TaxReturnID.HasValue Then
					.IsComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.ISCOMPLETE)
				End If

				If .TaxReturnID.HasValue Then
					.IsConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.ISCONFIRMED)
				End If

				If .TaxReturnID.HasValue Then
					.IsNotCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.ISNOTCANCELLED)
				End If

				If .TaxReturnID.HasValue Then
					.IsNotComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.ISNOTCOMPLETE)
				End If

				If .TaxReturnID.HasValue Then
					.IsNotConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.ISNOTCONFIRMED)
				End If

				If .TaxReturnID.HasValue Then
					.IsNotReadyToSendToCCH = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.ISNOTREADYTOSENDTOCCH)
				End If

				If .TaxReturnID.HasValue Then
					.IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.ISNOTVALIDNATIONALITY)
				End If

				If .TaxReturnID.HasValue Then
					.IsTrainingOffice = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.ISTRAININGOFFICE)
				End If

				If .TaxReturnID.HasValue Then
					.TaxReturnShortName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.TAXRETURNSHORTNAME)
				End If

				If .TaxReturnID.HasValue Then
					' Each TaxReturnStatusID_ flag is read on its own from its own column. Nothing
					' here ties them to one another.
					.TaxReturnStatusID_IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.TAXRETURNSTATUSID_ISCANCELLED)
				End If

				If .TaxReturnID.HasValue Then
					.TaxReturnStatusID_IsComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.TAXRETURNSTATUSID_ISCOMPLETE)
				End If

				If .TaxReturnID.HasValue Then
					.TaxReturnStatusID_IsFFEligibilityReview = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.TAXRETURNSTATUSID_ISFFELIGIBILITYREVIEW)
				End If

				If .TaxReturnID.HasValue Then
					.TaxReturnStatusID_IsFrontLoadReviewPassed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.TAXRETURNSTATUSID_ISFRONTLOADREVIEWPASSED)
				End If

				If .TaxReturnID.HasValue Then
					.TaxReturnStatusID_IsFrontLoadReviewRequired = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.TAXRETURNSTATUSID_ISFRONTLOADREVIEWREQUIRED)
				End If

				If .TaxReturnID.HasValue Then
					.TaxReturnStatusID_IsInFrontLoadReview = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.TAXRETURNSTATUSID_ISINFRONTLOADREVIEW)
				End If

				If .TaxReturnID.HasValue Then
					.TaxReturnStatusID_IsOpen = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.TAXRETURNSTATUSID_ISOPEN)
				End If

				If .TaxReturnID.HasValue Then
					.TaxReturnStatusID_IsProformaPending = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.TAXRETURNSTATUSID_ISPROFORMAPENDING)
				End If

				If .TaxReturnID.HasValue Then
					.TaxReturnStatusID_IsRejected = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.TAXRETURNSTATUSID_ISREJECTED)
				End If

				If .TaxReturnID.HasValue Then
					.TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.TRAFFICLIGHTID)
				End If

				If .TaxReturnID.HasValue Then
					' Date columns are read as Date? and assigned to the text box Value, so the
					' box can receive Nothing for a missing date.
					.AddedDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TaxReturn.Fields.ADDEDDATETIME)
				End If

				If .TaxReturnID.HasValue Then
					.AdminUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.ADMINUSERDISPLAYNAME)
				End If

				If .TaxReturnID.HasValue Then
					.CalcFFEligibilityReviewStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.CALCFFELIGIBILITYREVIEWSTATUSNAME)
				End If

				If .TaxReturnID.HasValue Then
					.CalcFrontLoadReviewStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.CALCFRONTLOADREVIEWSTATUSNAME)
				End If

				If .TaxReturnID.HasValue Then
					.CCHBusinessUnitNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.CCHBUSINESSUNITNAME)
				End If

				If .TaxReturnID.HasValue Then
					.CCHConfigurationSetNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.CCHCONFIGURATIONSETNAME)
				End If

				If .TaxReturnID.HasValue Then
					.CCHExportStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.CCHEXPORTSTATUSNAME)
				End If

				If .TaxReturnID.HasValue Then
					.CCHOfficeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.CCHOFFICENAME)
				End If

				If .TaxReturnID.HasValue Then
					.CCHReturnGroupNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.CCHRETURNGROUPNAME)
				End If

				If .TaxReturnID.HasValue Then
					.CCHReturnIDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.CCHRETURNID)
				End If

				If .TaxReturnID.HasValue Then
					' The version is read as Integer? even though it is shown in a text box.
					' Main_PreSave later compares this Value with the box's MinValue, and
					' Main_Save sends it back.
					.CCHReturnVersionTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.CCHRETURNVERSION)
				End If

				If .TaxReturnID.HasValue Then
					.ClientFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.CLIENTFULLNAME)
				End If

				If .TaxReturnID.HasValue Then
					.ConfirmedDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TaxReturn.Fields.CONFIRMEDDATETIME)
				End If

				If .TaxReturnID.HasValue Then
					.CountryNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.COUNTRYNAME)
				End If

				' Lookup lists are fetched again on every refresh, each into its own SCREENDATA
				' cache holder. A failed fetch throws ScreenDataException before the combo is
				' touched.
				SCREENDATA.FFEligibilityReviewStatusIDComboBox_CACHEITEM = RENNONOR.DataLayer.ReviewStatus_FFEligibility.Get()
				If Not SCREENDATA.FFEligibilityReviewStatusIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.FFEligibilityReviewStatusIDComboBox_CACHEITEM)
				End If

				' Initialize takes the data table, the value column and the display column. It
				' must run before SelectedValue is assigned just below.
				.FFEligibilityReviewStatusIDComboBox.Initialize(SCREENDATA.FFEligibilityReviewStatusIDComboBox_CACHEITEM.Data, Silos.ReviewStatus_FFEligibility.Fields.REVIEWSTATUSID, Silos.ReviewStatus_FFEligibility.Fields.REVIEWSTATUSNAME)

				If .TaxReturnID.HasValue Then
					' The stored status ID is selected from the REVIEWSTATUSID values that were
					' just loaded.
					.FFEligibilityReviewStatusIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FFELIGIBILITYREVIEWSTATUSID)
				End If

				' The third argument is True only when no tax return is loaded, so the user list
				' requested differs between a new record and an existing one.
				SCREENDATA.FrontLoaderUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, .TaxReturnID Is Nothing)
				If Not SCREENDATA.FrontLoaderUIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.FrontLoaderUIDComboBox_CACHEITEM)
				End If

				.FrontLoaderUIDComboBox.Initialize(SCREENDATA.FrontLoaderUIDComboBox_CACHEITEM.Data, Silos.DBUser_SimpleList.Fields.DBUSERID, Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

				If .TaxReturnID.HasValue Then
					' The stored front loader ID is matched against the DBUSERID values loaded
					' above. This combo's SelectedValue is one of the values Main_Save sends.
					.FrontLoaderUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FRONTLOADERUID)
				End If

				' Passes Nothing and True to the ReviewStatus query. The FF eligibility combo
				' above uses the separate ReviewStatus_FFEligibility query instead.
				SCREENDATA.FrontLoadReviewStatusIDComboBox_CACHEITEM = RENNONOR.DataLayer.ReviewStatus.Get(Nothing, True)
				If Not SCREENDATA.FrontLoadReviewStatusIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.FrontLoadReviewStatusIDComboBox_CACHEITEM)
				End If

				.FrontLoadReviewStatusIDComboBox.Initialize(SCREENDATA.FrontLoadReviewStatusIDComboBox_CACHEITEM.Data, Silos.ReviewStatus.Fields.REVIEWSTATUSID, Silos.ReviewStatus.Fields.REVIEWSTATUSNAME)

				If .TaxReturnID.HasValue Then
					.FrontLoadReviewStatusIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FRONTLOADREVIEWSTATUSID)
				End If

				If .TaxReturnID.HasValue Then
					.MissingInfoNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.MISSINGINFONOTES)
				End If

				If .TaxReturnID.HasValue Then
					.OfficeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.OFFICENAME)
				End If

				If .TaxReturnID.HasValue Then
					.SalesPersonUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.SALESPERSONUSERDISPLAYNAME)
				End If

				If .TaxReturnID.HasValue Then
					.SentToCCHTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.SENTTOCCHTEXT)
				End If

				If .TaxReturnID.HasValue Then
					.SignerUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.SIGNERUSERDISPLAYNAME)
				End If

				If .TaxReturnID.HasValue Then
					.TaxContactUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.TAXCONTACTUSERDISPLAYNAME)
				End If

				If .TaxReturnID.HasValue Then
					.TaxReturnNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.TAXRETURNNOTES)
				End If

				If .TaxReturnID.HasValue Then
					.TaxReturnStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.TAXRETURNSTATUSNAME)
				End If

				If .TaxReturnID.HasValue Then
					.TaxReturnTypeFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.TAXRETURNTYPEFULLNAME)
				End If

				If .TaxReturnID.HasValue Then
					.TaxYearTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.TAXYEAR)
				End If

				If .TaxReturnID.HasValue Then
					' PrevProjectComplexityID and ProjectComplexityID both come from
					' PROJECTCOMPLEXITYID, so they are equal after each refresh. Only
					' ProjectComplexityID is passed to TaxReturn_Filing.Save.
					.PrevProjectComplexityID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.PROJECTCOMPLEXITYID)
				End If

				If .TaxReturnID.HasValue Then
					.ProjectComplexityID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.PROJECTCOMPLEXITYID)
				End If

				If .TaxReturnID.HasValue Then
					.BFR_YNAnswerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.BFR_YNANSWERNAME)
				End If

				If .TaxReturnID.HasValue Then
					.CalcChildTaxCreditStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.CALCCHILDTAXCREDITSTATUSNAME)
				End If

				If .TaxReturnID.HasValue Then
					.CalcFilingStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.CALCFILINGSTATUSNAME)
				End If

				If .TaxReturnID.HasValue Then
					.CalcForeignTaxStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.CALCFOREIGNTAXSTATUSNAME)
				End If

				If .TaxReturnID.HasValue Then
					.CalcResidenceStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.CALCRESIDENCESTATUSNAME)
				End If

				If .TaxReturnID.HasValue Then
					.CalcSpouseForeignTaxStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.CALCSPOUSEFOREIGNTAXSTATUSNAME)
				End If

				If .TaxReturnID.HasValue Then
					.CalcSpouseResidenceStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.CALCSPOUSERESIDENCESTATUSNAME)
				End If

				If .TaxReturnID.HasValue Then
					.CapitalGainQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.CAPITALGAINQTY)
				End If

				' Each yes/no combo gets its own YNAnswer query result, even when the arguments
				' match, so every combo owns a separate cache item and data table. Most of them
				' pass True as the third argument; the rental property and self employment combos
				' pass False.
				SCREENDATA.CapitalGainYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
				If Not SCREENDATA.CapitalGainYNAnswerIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.CapitalGainYNAnswerIDComboBox_CACHEITEM)
				End If

				.CapitalGainYNAnswerIDComboBox.Initialize(SCREENDATA.CapitalGainYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)

				If .TaxReturnID.HasValue Then
					' Selecting the stored answer ID only works because Initialize above has
					' already loaded the YNANSWERID values.
					.CapitalGainYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.CAPITALGAINYNANSWERID)
				End If

				If .TaxReturnID.HasValue Then
					.ChildTaxCreditNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.CHILDTAXCREDITNOTES)
				End If

				' Child tax credit statuses come from TaxCreditStatus with the filter argument
				' left as Nothing, and are shown by TAXCREDITSTATUSNAME.
				SCREENDATA.ChildTaxCreditStatusIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxCreditStatus.Get(Nothing)
				If Not SCREENDATA.ChildTaxCreditStatusIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.ChildTaxCreditStatusIDComboBox_CACHEITEM)
				End If

				.ChildTaxCreditStatusIDComboBox.Initialize(SCREENDATA.ChildTaxCreditStatusIDComboBox_CACHEITEM.Data, Silos.TaxCreditStatus.Fields.TAXCREDITSTATUSID, Silos.TaxCreditStatus.Fields.TAXCREDITSTATUSNAME)

				If .TaxReturnID.HasValue Then
					.ChildTaxCreditStatusIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.CHILDTAXCREDITSTATUSID)
				End If

				If .TaxReturnID.HasValue Then
					.CompositeMaritalStatusTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.COMPOSITEMARITALSTATUSTEXT)
				End If

				If .TaxReturnID.HasValue Then
					.FBARQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FBARQTY)
				End If

				SCREENDATA.FBARYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
				If Not SCREENDATA.FBARYNAnswerIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.FBARYNAnswerIDComboBox_CACHEITEM)
				End If

				.FBARYNAnswerIDComboBox.Initialize(SCREENDATA.FBARYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)

				If .TaxReturnID.HasValue Then
					.FBARYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FBARYNANSWERID)
				End If

				If .TaxReturnID.HasValue Then
					' Loaded for display only. FEIEYear1TextBox is not among the values
					' Filing_Save sends, and neither are the other name and text boxes filled in
					' this method.
					.FEIEYear1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FEIEYEAR)
				End If

				If .TaxReturnID.HasValue Then
					.FilingNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.FILINGNOTES)
				End If

				' The filing status list is reloaded here and selected below.
				' FilingStatusIDComboBox.SelectedValue is one of the values Filing_Save sends.
				SCREENDATA.FilingStatusIDComboBox_CACHEITEM = RENNONOR.DataLayer.FilingStatus.Get(Nothing)
				If Not SCREENDATA.FilingStatusIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.FilingStatusIDComboBox_CACHEITEM)
				End If

				.FilingStatusIDComboBox.Initialize(SCREENDATA.FilingStatusIDComboBox_CACHEITEM.Data, Silos.FilingStatus.Fields.FILINGSTATUSID, Silos.FilingStatus.Fields.FILINGSTATUSNAME)

				If .TaxReturnID.HasValue Then
					.FilingStatusIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FILINGSTATUSID)
				End If

				If .TaxReturnID.HasValue Then
					.ForeignTaxNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.FOREIGNTAXNOTES)
				End If

				SCREENDATA.ForeignTaxStatusIDComboBox_CACHEITEM = RENNONOR.DataLayer.ForeignTaxStatus.Get(Nothing)
				If Not SCREENDATA.ForeignTaxStatusIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.ForeignTaxStatusIDComboBox_CACHEITEM)
				End If

				.ForeignTaxStatusIDComboBox.Initialize(SCREENDATA.ForeignTaxStatusIDComboBox_CACHEITEM.Data, Silos.ForeignTaxStatus.Fields.FOREIGNTAXSTATUSID, Silos.ForeignTaxStatus.Fields.FOREIGNTAXSTATUSNAME)

				If .TaxReturnID.HasValue Then
					.ForeignTaxStatusIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FOREIGNTAXSTATUSID)
				End If

				If .TaxReturnID.HasValue Then
					.Form3520QtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FORM3520QTY)
				End If

				SCREENDATA.Form3520YNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
				If Not SCREENDATA.Form3520YNAnswerIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.Form3520YNAnswerIDComboBox_CACHEITEM)
				End If

				.Form3520YNAnswerIDComboBox.Initialize(SCREENDATA.Form3520YNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)

				If .TaxReturnID.HasValue Then
					.Form3520YNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FORM3520YNANSWERID)
				End If

				If .TaxReturnID.HasValue Then
					.Form5471QtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FORM5471QTY)
				End If

				SCREENDATA.Form5471YNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
				If Not SCREENDATA.Form5471YNAnswerIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.Form5471YNAnswerIDComboBox_CACHEITEM)
				End If

				.Form5471YNAnswerIDComboBox.Initialize(SCREENDATA.Form5471YNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)

				If .TaxReturnID.HasValue Then
					.Form5471YNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FORM5471YNANSWERID)
				End If

				If .TaxReturnID.HasValue Then
					.Form8621QtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FORM8621QTY)
				End If

				SCREENDATA.Form8621YNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
				If Not SCREENDATA.Form8621YNAnswerIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.Form8621YNAnswerIDComboBox_CACHEITEM)
				End If

				.Form8621YNAnswerIDComboBox.Initialize(SCREENDATA.Form8621YNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)

				If .TaxReturnID.HasValue Then
					.Form8621YNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FORM8621YNANSWERID)
				End If

				If .TaxReturnID.HasValue Then
					.Form8858QtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FORM8858QTY)
				End If

				SCREENDATA.Form8858YNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
				If Not SCREENDATA.Form8858YNAnswerIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.Form8858YNAnswerIDComboBox_CACHEITEM)
				End If

				.Form8858YNAnswerIDComboBox.Initialize(SCREENDATA.Form8858YNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)

				If .TaxReturnID.HasValue Then
					.Form8858YNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FORM8858YNANSWERID)
				End If

				If .TaxReturnID.HasValue Then
					.Form8865QtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FORM8865QTY)
				End If

				SCREENDATA.Form8865YNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
				If Not SCREENDATA.Form8865YNAnswerIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.Form8865YNAnswerIDComboBox_CACHEITEM)
				End If

				.Form8865YNAnswerIDComboBox.Initialize(SCREENDATA.Form8865YNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)

				If .TaxReturnID.HasValue Then
					.Form8865YNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FORM8865YNANSWERID)
				End If

				If .TaxReturnID.HasValue Then
					.Form8938QtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FORM8938QTY)
				End If

				SCREENDATA.Form8938YNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
				If Not SCREENDATA.Form8938YNAnswerIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.Form8938YNAnswerIDComboBox_CACHEITEM)
				End If

				.Form8938YNAnswerIDComboBox.Initialize(SCREENDATA.Form8938YNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)

				If .TaxReturnID.HasValue Then
					.Form8938YNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FORM8938YNANSWERID)
				End If

				SCREENDATA.FTCPaymentTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.FTCPaymentType.Get(Nothing)
				If Not SCREENDATA.FTCPaymentTypeIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.FTCPaymentTypeIDComboBox_CACHEITEM)
				End If

				.FTCPaymentTypeIDComboBox.Initialize(SCREENDATA.FTCPaymentTypeIDComboBox_CACHEITEM.Data, Silos.FTCPaymentType.Fields.FTCPAYMENTTYPEID, Silos.FTCPaymentType.Fields.FTCPAYMENTTYPENAME)

				If .TaxReturnID.HasValue Then
					.FTCPaymentTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.FTCPAYMENTTYPEID)
				End If

				If .TaxReturnID.HasValue Then
					.GreenCard_YNAnswerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.GREENCARD_YNANSWERNAME)
				End If

				If .TaxReturnID.HasValue Then
					.HasChildTaxCreditQualifyingDependent_YNAnswerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.HASCHILDTAXCREDITQUALIFYINGDEPENDENT_YNANSWERNAME)
				End If

				If .TaxReturnID.HasValue Then
					.HasHeadOfHouseholdQualifyingDependent_YNAnswerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.HASHEADOFHOUSEHOLDQUALIFYINGDEPENDENT_YNANSWERNAME)
				End If

				If .TaxReturnID.HasValue Then
					.InclSpouse_YNAnswerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.INCLSPOUSE_YNANSWERNAME)
				End If

				If .TaxReturnID.HasValue Then
					.IRSConsent2_YNAnswerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.IRSCONSENT2_YNANSWERNAME)
				End If

				' Unlike the other controls, both check boxes also get an explicit False in the
				' ElseIf branch while the screen is not yet initialised. This matches the reset
				' block.
				If .TaxReturnID.HasValue Then
					.IsStreamlineProcessCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.ISSTREAMLINEPROCESS)
				ElseIf Not _cfg.IsInitialised Then
					.IsStreamlineProcessCheckBox.IsChecked = False
				End If

				If .TaxReturnID.HasValue Then
					.IsTreatyResourcingCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.ISTREATYRESOURCING)
				ElseIf Not _cfg.IsInitialised Then
					.IsTreatyResourcingCheckBox.IsChecked = False
				End If

				If .TaxReturnID.HasValue Then
					.NationalityFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.NATIONALITYFULLNAME)
				End If

				If .TaxReturnID.HasValue Then
					.NationalityIsBFRApproved_YNAnswerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.NATIONALITYISBFRAPPROVED_YNANSWERNAME)
				End If

				If .TaxReturnID.HasValue Then
					.NonUSDaysFullTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.NONUSDAYSFULLTEXT)
				End If

				If .TaxReturnID.HasValue Then
					.NonUSEmployment_YNAnswerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.NONUSEMPLOYMENT_YNANSWERNAME)
				End If

				If .TaxReturnID.HasValue Then
					.NonUSSelfEmployment_YNAnswerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.NONUSSELFEMPLOYMENT_YNANSWERNAME)
				End If

				If .TaxReturnID.HasValue Then
					' Tax amounts are read as Decimal?, so the amount keeps its fractional part
					' and can hold Nothing.
					.NonUSUSDTaxAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxReturn.Fields.NONUSUSDTAXAMT)
				End If

				If .TaxReturnID.HasValue Then
					.OtherParticularsNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.OTHERPARTICULARSNOTES)
				End If

				If .TaxReturnID.HasValue Then
					.ProjectComplexityNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.PROJECTCOMPLEXITYNAME)
				End If

				' The first argument is True only when no tax return is loaded, like the user list
				' query above. This combo displays PROJECTTYPECODE rather than a name column.
				SCREENDATA.ProjectTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ProjectType_SimpleList.Get(.TaxReturnID Is Nothing, Nothing, Nothing, True)
				If Not SCREENDATA.ProjectTypeIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.ProjectTypeIDComboBox_CACHEITEM)
				End If

				.ProjectTypeIDComboBox.Initialize(SCREENDATA.ProjectTypeIDComboBox_CACHEITEM.Data, Silos.ProjectType_SimpleList.Fields.PROJECTTYPEID, Silos.ProjectType_SimpleList.Fields.PROJECTTYPECODE)

				If .TaxReturnID.HasValue Then
					.ProjectTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.PROJECTTYPEID)
				End If

				If .TaxReturnID.HasValue Then
					.RentalPropertyQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.RENTALPROPERTYQTY)
				End If

				' Passes False as the third YNAnswer argument, unlike the capital gain, FBAR and
				' form combos above, which pass True. This list can therefore differ from theirs.
				SCREENDATA.RentalPropertyYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, False, Nothing)
				If Not SCREENDATA.RentalPropertyYNAnswerIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.RentalPropertyYNAnswerIDComboBox_CACHEITEM)
				End If

				.RentalPropertyYNAnswerIDComboBox.Initialize(SCREENDATA.RentalPropertyYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)

				If .TaxReturnID.HasValue Then
					.RentalPropertyYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.RENTALPROPERTYYNANSWERID)
				End If

				If .TaxReturnID.HasValue Then
					.ResidenceNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.RESIDENCENOTES)
				End If

				SCREENDATA.ResidenceStatusIDComboBox_CACHEITEM = RENNONOR.DataLayer.ResidenceStatus.Get(Nothing)
				If Not SCREENDATA.ResidenceStatusIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.ResidenceStatusIDComboBox_CACHEITEM)
				End If

				.ResidenceStatusIDComboBox.Initialize(SCREENDATA.ResidenceStatusIDComboBox_CACHEITEM.Data, Silos.ResidenceStatus.Fields.RESIDENCESTATUSID, Silos.ResidenceStatus.Fields.RESIDENCESTATUSNAME)

				If .TaxReturnID.HasValue Then
					.ResidenceStatusIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.RESIDENCESTATUSID)
				End If

				If .TaxReturnID.HasValue Then
					.SBFR_YNAnswerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.SBFR_YNANSWERNAME)
				End If

				If .TaxReturnID.HasValue Then
					.SelfEmploymentQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.SELFEMPLOYMENTQTY)
				End If

				SCREENDATA.SelfEmploymentYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, False, Nothing)
				If Not SCREENDATA.SelfEmploymentYNAnswerIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.SelfEmploymentYNAnswerIDComboBox_CACHEITEM)
				End If

				.SelfEmploymentYNAnswerIDComboBox.Initialize(SCREENDATA.SelfEmploymentYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)

				If .TaxReturnID.HasValue Then
					.SelfEmploymentYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.SELFEMPLOYMENTYNANSWERID)
				End If

				If .TaxReturnID.HasValue Then
					.SpouseAmericanOrGreenCard_YNAnswerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.SPOUSEAMERICANORGREENCARD_YNANSWERNAME)
				End If

				If .TaxReturnID.HasValue Then
					.SpouseFEIEYearTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.SPOUSEFEIEYEAR)
				End If

				' Reuses the ForeignTaxStatus query and columns of ForeignTaxStatusIDComboBox, but
				' stores the result in its own cache holder.
				SCREENDATA.SpouseForeignTaxStatusIDComboBox_CACHEITEM = RENNONOR.DataLayer.ForeignTaxStatus.Get(Nothing)
				If Not SCREENDATA.SpouseForeignTaxStatusIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.SpouseForeignTaxStatusIDComboBox_CACHEITEM)
				End If

				.SpouseForeignTaxStatusIDComboBox.Initialize(SCREENDATA.SpouseForeignTaxStatusIDComboBox_CACHEITEM.Data, Silos.ForeignTaxStatus.Fields.FOREIGNTAXSTATUSID, Silos.ForeignTaxStatus.Fields.FOREIGNTAXSTATUSNAME)

				If .TaxReturnID.HasValue Then
					.SpouseForeignTaxStatusIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.SPOUSEFOREIGNTAXSTATUSID)
				End If

				If .TaxReturnID.HasValue Then
					.SpouseNationalityIsBFRApproved_YNAnswerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.SPOUSENATIONALITYISBFRAPPROVED_YNANSWERNAME)
				End If

				If .TaxReturnID.HasValue Then
					.SpouseNonUSDaysFullTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.SPOUSENONUSDAYSFULLTEXT)
				End If

				If .TaxReturnID.HasValue Then
					.SpouseNonUSUSDTaxAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxReturn.Fields.SPOUSENONUSUSDTAXAMT)
				End If

				' Reuses the ResidenceStatus query and columns of ResidenceStatusIDComboBox, with
				' a separate cache holder for the spouse combo.
				SCREENDATA.SpouseResidenceStatusIDComboBox_CACHEITEM = RENNONOR.DataLayer.ResidenceStatus.Get(Nothing)
				If Not SCREENDATA.SpouseResidenceStatusIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.SpouseResidenceStatusIDComboBox_CACHEITEM)
				End If

				.SpouseResidenceStatusIDComboBox.Initialize(SCREENDATA.SpouseResidenceStatusIDComboBox_CACHEITEM.Data, Silos.ResidenceStatus.Fields.RESIDENCESTATUSID, Silos.ResidenceStatus.Fields.RESIDENCESTATUSNAME)

				If .TaxReturnID.HasValue Then
					.SpouseResidenceStatusIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn.Fields.SPOUSERESIDENCESTATUSID)
				End If

				If .TaxReturnID.HasValue Then
					.SpouseUSDepartureDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TaxReturn.Fields.SPOUSEUSDEPARTUREDATE)
				End If

				If .TaxReturnID.HasValue Then
					.SUSR_YNAnswerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.SUSR_YNANSWERNAME)
				End If

				If .TaxReturnID.HasValue Then
					.USDepartureDate1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TaxReturn.Fields.USDEPARTUREDATE)
				End If

				If .TaxReturnID.HasValue Then
					.USEmployment_YNAnswerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.USEMPLOYMENT_YNANSWERNAME)
				End If

				If .TaxReturnID.HasValue Then
					.USR_YNAnswerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.USR_YNANSWERNAME)
				End If

				If .TaxReturnID.HasValue Then
					.USRetirement_YNAnswerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.USRETIREMENT_YNANSWERNAME)
				End If

				If .TaxReturnID.HasValue Then
					.USSelfEmployment_YNAnswerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.USSELFEMPLOYMENT_YNANSWERNAME)
				End If

				If .TaxReturnID.HasValue Then
					.CCHResponseTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn.Fields.CCHRESPONSETEXT)
				End If

				' Events are re-enabled only after every control has been filled. IsDirty is
				' cleared last, so the values just loaded count as unchanged.
				WFSV.IsSuppressEvents = False
				IsDirty = False

			End With

		End Sub

		''' <summary>
		''' Empty; calling it has no effect.
		''' </summary>
		Public Sub SetControlInitialValues()
		End Sub

		''' <summary>
		''' Rebuilds the complexity grid. First the override complexity combo data is loaded. Then,
		''' when a TaxReturnID exists, the rows are fetched, five bookkeeping columns are added,
		''' rows that failed in the last TaxReturnComplexityGrid_Save are merged back from
		''' ErrorData, and the grid is refreshed and made editable. With no TaxReturnID the grid is
		''' only disabled. Any failure is recorded through SetAbortAndClose and reported by
		''' ScreenCriticalError in the Finally block.
		''' </summary>
		Public Sub Refresh_TaxReturnComplexityGrid()
			With _cfg.Fields
				Try

					' Combo data for the override column is set before any rows are shown. A
					' failure here throws into the Catch blocks below.
					RefreshGridCombos_TaxReturnComplexityGrid()

					If .TaxReturnID.HasValue Then
						RefreshGridCombos_TaxReturnComplexityGrid()

						' Rows are fetched for the current TaxReturnID, and a failed fetch throws
						' ScreenDataException to the first Catch.
						TaxReturnComplexityGrid_DATA.CacheItem = RENNONOR.DataLayer.TaxReturnComplexity.Get(.TaxReturnID)

						If Not TaxReturnComplexityGrid_DATA.CacheItem.Success Then
							Throw New ScreenDataException(TaxReturnComplexityGrid_DATA.CacheItem)
						End If

						' The runtime permission is set to Edit before the data is shown. The
						' design permission is set separately below, and both are applied by
						' ApplyPermissionType at the end.
						.TaxReturnComplexityGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Edit
						' The cache item's table is changed in place. The added columns let
						' ErrorData rows, which are cloned from the grid data, line up with
						' freshly loaded rows when ItemArray values are copied across.
						Dim gridData As DataTable = TaxReturnComplexityGrid_DATA.CacheItem.Data

						'Add error checking mechanism
						gridData.Columns.Add(New DataColumn(Fields.TaxReturnComplexityGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
						' New rows start valid, not deleted and unchanged.
						' TaxReturnComplexityGrid_Save sends only rows whose has-changed value is
						' True and whose is-deleted value is not True.
						gridData.Columns.Add(New DataColumn(Fields.TaxReturnComplexityGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						gridData.Columns.Add(New DataColumn(Fields.TaxReturnComplexityGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

						' The error flag and text are filled by TaxReturnComplexityGrid_Save for
						' rows whose save failed. The text defaults to an empty string rather than
						' Nothing.
						gridData.Columns.Add(New DataColumn(Fields.TaxReturnComplexityGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						gridData.Columns.Add(New DataColumn(Fields.TaxReturnComplexityGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

						'Check if there are any error in the "Save" process.
						'In order to import those rows that did not save successfully, the following
						'  code is required.
						If .TaxReturnComplexityGrid.ErrorData IsNot Nothing Then
							'Check which rows contained errors: - Then add the updated originals
							Dim errorText As New List(Of String)
							' Each error row is matched by TaxReturnComplexityID. A row with an ID
							' is an existing record: if the reloaded data still holds that ID, the
							' reloaded row takes the failed row's values, so the user's edits and
							' error text reappear. A row without an ID was a failed insert and
							' goes back in as a new row.
							For Each row As DataRow In .TaxReturnComplexityGrid.ErrorData.Rows
								Dim TaxReturnComplexityID As Integer? = row.Field(Of Integer?)(Fields.TaxReturnComplexityGrid_Columns.TaxReturnComplexityID.ColumnName)
								If TaxReturnComplexityID.HasValue Then
									' Update existing grid entity row

									Dim failedRow = From fr As DataRow In gridData.Rows
									                Let rowEntityID As Integer? = fr.Field(Of Integer?)(Fields.TaxReturnComplexityGrid_Columns.TaxReturnComplexityID.ColumnName)
									                Where rowEntityID = TaxReturnComplexityID
									                Select fr

									' The Where clause compares nullable integers, so grid rows
									' whose ID is Nothing never match. Only the first match is
									' overwritten.
									If failedRow.Any Then
										'So the rows that failed will be updated
										gridData.Rows(gridData.Rows.IndexOf(failedRow(0))).ItemArray = row.ItemArray
									Else
										' When the record is gone from the reload, its error
										' cannot be shown on a row, so a message line is built
										' instead. It holds the ID column's name and the ID, then
										' the error text from its first asterisk onward. For
										' example, ID 42 with error text "Save failed * Value
										' required" contributes the ID line and then "* Value
										' required".
										Dim errText As String = row.Field(Of String)(Fields.TaxReturnComplexityGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
										errorText.Add($"{Fields.TaxReturnComplexityGrid_Columns.TaxReturnComplexityID.ColumnName}: {TaxReturnComplexityID}{vbNewLine}{errText.Substring(errText.IndexOf("*"c))}{vbNewLine}" & "")
									End If
								Else
									'These are the rows that failed to be inserted and passed back from Save process for correction
									Dim newRow As DataRow = gridData.NewRow()
									newRow.ItemArray = row.ItemArray
									' Each failed insert is put at index 0. With several such
									' rows, each later one lands above the earlier ones, so they
									' appear in reverse of their ErrorData order.
									gridData.Rows.InsertAt(newRow, 0)
								End If
							Next

							' One message box lists every error row that had no matching record,
							' joined by new lines.
							If errorText.Count > 0 Then
								MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, errorText.ToArray)}")
							End If

							' Error rows minus unmatched rows gives the number of error rows now
							' shown on the grid. For example, 3 error rows with 1 unmatched gives
							' 3 > 1, so the error button column is viewable. If all 3 were
							' unmatched, 3 > 3 is False and the column is disabled.
							If .TaxReturnComplexityGrid.ErrorData.Rows.Count > errorText.Count Then
								Fields.TaxReturnComplexityGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.View
							Else
								' just disable the ErrorButton Column
								Fields.TaxReturnComplexityGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
							End If

							'Mark dirty so user is prompted to save or discard unsaved changes
							.TaxReturnComplexityGrid.IsDirty = True

						Else
							'All operation was fine in the last post, so no error occur.
							' just disable the ErrorButton Column
							Fields.TaxReturnComplexityGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
							' A reload with no pending save errors leaves the grid clean, so no
							' unsaved-changes prompt follows.
							.TaxReturnComplexityGrid.IsDirty = False
						End If

						' Cleared once merged, so a later refresh does not apply the same failed
						' rows again. A new ErrorData is created only when a row fails in a later
						' save.
						.TaxReturnComplexityGrid.ErrorData = Nothing

						'Refresh grid with data that caters for required additional columns - isValid, isDeleted, hasChanged
						.TaxReturnComplexityGrid.RefreshGrid(gridData, Nothing)

						.TaxReturnComplexityGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Edit
					Else
						' Without a TaxReturnID no rows are loaded, so the grid is disabled rather
						' than editable.
						.TaxReturnComplexityGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
					End If

					' Applied on both branches, so the permission chosen above takes effect
					' whenever no exception occurred.
					.TaxReturnComplexityGrid.ControlPermissions.ApplyPermissionType()

				Catch ex1 As ScreenDataException
					' Exception thrown when there's something wrong with Data being retrieved by the data access layer
					_cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
				Catch ex2 As System.Exception
					' Any other exception is recorded without the data-layer details that
					' ScreenDataException carries.
					_cfg.SetAbortAndClose(ex2)
				Finally
					If _cfg.IsAbortAndClose Then
						' Runs whether or not this method threw, so an abort flag that was already
						' set on the configuration is reported here as well.
						MainForm.ScreenCriticalError(_cfg)
					End If
				End Try
			End With
		End Sub

		''' <summary>
		''' Same flow as the complexity grid refresh, but for the WinScreen list. Rows come from
		''' TaxReturn_WinScreenList, filtered by the question selected in the filter combo. Failed
		''' rows are matched back by WinScreenID, and no column combo data is loaded for this grid.
		''' The filter value is read each time this method runs.
		''' </summary>
		Public Sub Refresh_TaxReturn_WinScreenGrid()
			With _cfg.Fields
				Try

					If .TaxReturnID.HasValue Then

						' The filter combo's SelectedValue is passed unchanged. That combo's list
						' is filled by RefreshTabFilters_TaxReturn_WinScreenTab.
						TaxReturn_WinScreenGrid_DATA.CacheItem = RENNONOR.DataLayer.TaxReturn_WinScreenList.Get(.TaxReturnID, .TaxReturn_WinScreen_QuestionIDFilterComboBox.SelectedValue)

						If Not TaxReturn_WinScreenGrid_DATA.CacheItem.Success Then
							Throw New ScreenDataException(TaxReturn_WinScreenGrid_DATA.CacheItem)
						End If

						.TaxReturn_WinScreenGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Edit
						Dim gridData As DataTable = TaxReturn_WinScreenGrid_DATA.CacheItem.Data

						'Add error checking mechanism
						gridData.Columns.Add(New DataColumn(Fields.TaxReturn_WinScreenGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
						gridData.Columns.Add(New DataColumn(Fields.TaxReturn_WinScreenGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						gridData.Columns.Add(New DataColumn(Fields.TaxReturn_WinScreenGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

						gridData.Columns.Add(New DataColumn(Fields.TaxReturn_WinScreenGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						gridData.Columns.Add(New DataColumn(Fields.TaxReturn_WinScreenGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

						'Check if there are any error in the "Save" process.
						'In order to import those rows that did not save successfully, the following
						'  code is required.
						If .TaxReturn_WinScreenGrid.ErrorData IsNot Nothing Then
							'Check which rows contained errors: - Then add the updated originals
							Dim errorText As New List(Of String)
							' Error rows with a WinScreenID overwrite the matching reloaded row.
							' Rows without one are failed inserts and go back in at the top.
							For Each row As DataRow In .TaxReturn_WinScreenGrid.ErrorData.Rows
								Dim WinScreenID As Integer? = row.Field(Of Integer?)(Fields.TaxReturn_WinScreenGrid_Columns.WinScreenID.ColumnName)
								If WinScreenID.HasValue Then
									' Update existing grid entity row

									Dim failedRow = From fr As DataRow In gridData.Rows
									                Let rowEntityID As Integer? = fr.Field(Of Integer?)(Fields.TaxReturn_WinScreenGrid_Columns.WinScreenID.ColumnName)
									                Where rowEntityID = WinScreenID
									                Select fr

									If failedRow.Any Then
										'So the rows that failed will be updated
										gridData.Rows(gridData.Rows.IndexOf(failedRow(0))).ItemArray = row.ItemArray
									Else
										' As in the complexity grid, the message keeps the error
										' text from its first asterisk onward, after the ID
										' column's name and value.
										Dim errText As String = row.Field(Of String)(Fields.TaxReturn_WinScreenGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
										errorText.Add($"{Fields.TaxReturn_WinScreenGrid_Columns.WinScreenID.ColumnName}: {WinScreenID}{vbNewLine}{errText.Substring(errText.IndexOf("*"c))}{vbNewLine}" & "")
									End If
								Else
									'These are the rows that failed to be inserted and passed back from Save process for correction
									Dim newRow As DataRow = gridData.NewRow()
									newRow.ItemArray = row.ItemArray
									' Inserting at index 0 each time reverses the order of these
									' rows relative to ErrorData.
									gridData.Rows.InsertAt(newRow, 0)
								End If
							Next

							If errorText.Count > 0 Then
								MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, errorText.ToArray)}")
							End If

							' Same rule as the complexity grid: the error button column is
							' viewable only when at least one error row was placed on the grid.
							If .TaxReturn_WinScreenGrid.ErrorData.Rows.Count > errorText.Count Then
								Fields.TaxReturn_WinScreenGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.View
							Else
								' just disable the ErrorButton Column
								Fields.TaxReturn_WinScreenGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
							End If

							'Mark dirty so user is prompted to save or discard unsaved changes
							.TaxReturn_WinScreenGrid.IsDirty = True

						Else
							'All operation was fine in the last post, so no error occur.
							' just disable the ErrorButton Column
							Fields.TaxReturn_WinScreenGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
							.TaxReturn_WinScreenGrid.IsDirty = False
						End If

						' Cleared after merging, so the same failed rows are not applied on the
						' next refresh.
						.TaxReturn_WinScreenGrid.ErrorData = Nothing

						'Refresh grid with data that caters for required additional columns - isValid, isDeleted, hasChanged
						.TaxReturn_WinScreenGrid.RefreshGrid(gridData, Nothing)

						.TaxReturn_WinScreenGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Edit
					Else
						' With no TaxReturnID the grid is disabled and no rows are fetched.
						.TaxReturn_WinScreenGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
					End If

					.TaxReturn_WinScreenGrid.ControlPermissions.ApplyPermissionType()

				Catch ex1 As ScreenDataException
					' Exception thrown when there's something wrong with Data being retrieved by the data access layer
					_cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
				Catch ex2 As System.Exception
					_cfg.SetAbortAndClose(ex2)
				Finally
					If _cfg.IsAbortAndClose Then
						MainForm.ScreenCriticalError(_cfg)
					End If
				End Try
			End With
		End Sub

		''' <summary>
		''' Loads project complexities into the combo of the grid's OverrideProjectComplexityID
		''' column. It throws ScreenDataException on failure instead of catching it, leaving
		''' handling to the Try block in Refresh_TaxReturnComplexityGrid.
		''' </summary>
		Private Sub RefreshGridCombos_TaxReturnComplexityGrid()
			With _cfg.Fields

				TaxReturnComplexityGrid_DATA.OverrideProjectComplexityID_CACHEITEM = RENNONOR.DataLayer.ProjectComplexity.Get(Nothing)
				If Not TaxReturnComplexityGrid_DATA.OverrideProjectComplexityID_CACHEITEM.Success Then
					Throw New ScreenDataException(TaxReturnComplexityGrid_DATA.OverrideProjectComplexityID_CACHEITEM)
				End If

				.TaxReturnComplexityGrid.SetComboData(Fields.TaxReturnComplexityGrid_Columns.OverrideProjectComplexityID, TaxReturnComplexityGrid_DATA.OverrideProjectComplexityID_CACHEITEM?.Data)

			End With
		End Sub

		''' <summary>
		''' Fills the WinScreen tab's question filter combo from QuestionSet, with QUESTIONID as the
		''' value and QUESTIONTEXT as the display. Events are suppressed while the list is assigned.
		''' Failures are recorded and reported the same way as in the grid refresh methods.
		''' </summary>
		Public Sub RefreshTabFilters_TaxReturn_WinScreenTab()
			Try

				With _cfg.Fields
					TAB_TAXRETURN_WINSCREEN_FILTER_DATA.QuestionID_CACHEITEM = RENNONOR.DataLayer.QuestionSet.Get()
					If Not TAB_TAXRETURN_WINSCREEN_FILTER_DATA.QuestionID_CACHEITEM.Success Then
						Throw New ScreenDataException(TAB_TAXRETURN_WINSCREEN_FILTER_DATA.QuestionID_CACHEITEM)
					End If

					' Suppression starts only after the query has succeeded, so the throw above
					' leaves the event setting unchanged.
					WFSV.IsSuppressEvents = True
					.TaxReturn_WinScreen_QuestionIDFilterComboBox.Initialize(TAB_TAXRETURN_WINSCREEN_FILTER_DATA.QuestionID_CACHEITEM.Data, Silos.QuestionSet.Fields.QUESTIONID, Silos.QuestionSet.Fields.QUESTIONTEXT)

					WFSV.IsSuppressEvents = False
				End With
			Catch ex1 As ScreenDataException
				' Exception thrown when there's something wrong with Data being retrieved by the data access layer
				_cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)
			Catch ex2 As System.Exception
				_cfg.SetAbortAndClose(ex2)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Always returns True; nothing in Fields is read.
		''' </summary>
		Public Function TaxReturn_WinScreenTabFilters_IsValid() As Boolean
			With _cfg.Fields
				Return True
			End With
		End Function

		''' <summary>
		''' Returns the short name loaded by RefreshControls. For a new return it is Nothing after
		''' the first refresh.
		''' </summary>
		Public Function GetScreenSubTitle() As String

			Return _cfg.Fields.TaxReturnShortName

		End Function

		''' <summary>
		''' Checks the main tab before Main_Save. A blank version passes. A value below MinValue
		''' adds a message starting with "* ". All messages appear in one box, and the function
		''' returns True only when none were added. For example, MinValue 1 and value 0 give "* CCH
		''' Return Version is less than the minimum value (1)" and the function returns False.
		''' </summary>
		Public Function Main_PreSave() As Boolean
			With _cfg.Fields

				Dim errorText As New List(Of String)

				' Min Value Checks
				If .CCHReturnVersionTextBox.Value IsNot Nothing AndAlso .CCHReturnVersionTextBox.Value < .CCHReturnVersionTextBox.MinValue Then
					errorText.Add($"* CCH Return Version is less than the minimum value ({.CCHReturnVersionTextBox.MinValue})")
				End If

				If errorText.Count > 0 Then
					MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorText.ToArray))
				End If

				Return errorText.Count = 0

			End With
		End Function

		''' <summary>
		''' Applies the same rule to the filing tab's ten quantity boxes, each checked only when it
		''' has a value. Every message uses the generic "Qty" wording and names the minimum but not
		''' the box. Two failing boxes with the same MinValue therefore produce two identical lines.
		''' </summary>
		Public Function Filing_PreSave() As Boolean
			With _cfg.Fields

				Dim errorText As New List(Of String)

				' Min Value Checks
				If .CapitalGainQtyTextBox.Value IsNot Nothing AndAlso .CapitalGainQtyTextBox.Value < .CapitalGainQtyTextBox.MinValue Then
					errorText.Add($"* Qty is less than the minimum value ({.CapitalGainQtyTextBox.MinValue})")
				End If

				If .FBARQtyTextBox.Value IsNot Nothing AndAlso .FBARQtyTextBox.Value < .FBARQtyTextBox.MinValue Then
					errorText.Add($"* Qty is less than the minimum value ({.FBARQtyTextBox.MinValue})")
				End If

				If .Form3520QtyTextBox.Value IsNot Nothing AndAlso .Form3520QtyTextBox.Value < .Form3520QtyTextBox.MinValue Then
					errorText.Add($"* Qty is less than the minimum value ({.Form3520QtyTextBox.MinValue})")
				End If

				If .Form5471QtyTextBox.Value IsNot Nothing AndAlso .Form5471QtyTextBox.Value < .Form5471QtyTextBox.MinValue Then
					errorText.Add($"* Qty is less than the minimum value ({.Form5471QtyTextBox.MinValue})")
				End If

				If .Form8621QtyTextBox.Value IsNot Nothing AndAlso .Form8621QtyTextBox.Value < .Form8621QtyTextBox.MinValue Then
					errorText.Add($"* Qty is less than the minimum value ({.Form8621QtyTextBox.MinValue})")
				End If

				If .Form8858QtyTextBox.Value IsNot Nothing AndAlso .Form8858QtyTextBox.Value < .Form8858QtyTextBox.MinValue Then
					errorText.Add($"* Qty is less than the minimum value ({.Form8858QtyTextBox.MinValue})")
				End If

				If .Form8865QtyTextBox.Value IsNot Nothing AndAlso .Form8865QtyTextBox.Value < .Form8865QtyTextBox.MinValue Then
					errorText.Add($"* Qty is less than the minimum value ({.Form8865QtyTextBox.MinValue})")
				End If

				If .Form8938QtyTextBox.Value IsNot Nothing AndAlso .Form8938QtyTextBox.Value < .Form8938QtyTextBox.MinValue Then
					errorText.Add($"* Qty is less than the minimum value ({.Form8938QtyTextBox.MinValue})")
				End If

				If .RentalPropertyQtyTextBox.Value IsNot Nothing AndAlso .RentalPropertyQtyTextBox.Value < .RentalPropertyQtyTextBox.MinValue Then
					errorText.Add($"* Qty is less than the minimum value ({.RentalPropertyQtyTextBox.MinValue})")
				End If

				If .SelfEmploymentQtyTextBox.Value IsNot Nothing AndAlso .SelfEmploymentQtyTextBox.Value < .SelfEmploymentQtyTextBox.MinValue Then
					errorText.Add($"* Qty is less than the minimum value ({.SelfEmploymentQtyTextBox.MinValue})")
				End If

				If errorText.Count > 0 Then
					MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorText.ToArray))
				End If

				Return errorText.Count = 0

			End With
		End Function

		''' <summary>
		''' Saves the main tab's editable values, keyed by TaxReturnID: the two review status
		''' combos, the CCH return version, the front loader and both notes fields. On success the
		''' returned value becomes the TaxReturnID, so a new return gets its ID here and later saves
		''' and refreshes use it. On failure the error is logged only when IsNotValidation is set,
		''' but the user message is shown either way.
		''' </summary>
		Public Function Main_Save() As Boolean
			With _cfg.Fields
				Dim procResult As ProcResult = RENNONOR.DataLayer.TaxReturn_Main.Save(.TaxReturnID, .FFEligibilityReviewStatusIDComboBox.SelectedValue, .FrontLoadReviewStatusIDComboBox.SelectedValue, .CCHReturnVersionTextBox.Value, .FrontLoaderUIDComboBox.SelectedValue, .TaxReturnNotesTextBox.Value, .MissingInfoNotesTextBox.Value)

				If procResult.Success Then
					' ReturnValue is stored in Fields, which is where Filing_Save, Delete and the
					' refresh methods read the ID from.
					.TaxReturnID = procResult.ReturnValue
					IsDirty = False
				Else
					If procResult.IsNotValidation Then
						' Validation failures are shown to the user without being logged; other
						' failures are both logged and shown.
						MainForm.LogScreenProcResultError(procResult)
					End If
					MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
				End If

				' Copied on success and failure alike, so the configuration reflects the latest
				' save attempt.
				_cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
				Return procResult.Success
			End With
		End Function

		''' <summary>
		''' Sends the filing tab values by position to TaxReturn_Filing.Save, keyed by the current
		''' TaxReturnID. Unlike Main_Save, it leaves TaxReturnID unchanged. When it runs after
		''' Main_Save in the same save, it therefore uses the ID that Main_Save stored.
		''' ProjectComplexityID comes from the state value rather than a control.
		''' </summary>
		Public Function Filing_Save() As Boolean
			With _cfg.Fields
				Dim procResult As ProcResult = RENNONOR.DataLayer.TaxReturn_Filing.Save(.TaxReturnID, .CapitalGainYNAnswerIDComboBox.SelectedValue, .CapitalGainQtyTextBox.Value, .ChildTaxCreditNotesTextBox.Value, .FBARYNAnswerIDComboBox.SelectedValue, .FBARQtyTextBox.Value, .FilingStatusIDComboBox.SelectedValue, .FilingNotesTextBox.Value, .ForeignTaxStatusIDComboBox.SelectedValue, .SpouseForeignTaxStatusIDComboBox.SelectedValue, .ForeignTaxNotesTextBox.Value, .Form3520YNAnswerIDComboBox.SelectedValue, .Form3520QtyTextBox.Value, .Form5471YNAnswerIDComboBox.SelectedValue, .Form5471QtyTextBox.Value, .Form8621YNAnswerIDComboBox.SelectedValue, .Form8621QtyTextBox.Value, .Form8858YNAnswerIDComboBox.SelectedValue, .Form8858QtyTextBox.Value, .Form8865YNAnswerIDComboBox.SelectedValue, .Form8865QtyTextBox.Value, .Form8938YNAnswerIDComboBox.SelectedValue, .Form8938QtyTextBox.Value, .FTCPaymentTypeIDComboBox.SelectedValue, .IsStreamlineProcessCheckBox.IsChecked, .IsTreatyResourcingCheckBox.IsChecked, .OtherParticularsNotesTextBox.Value, .ProjectComplexityID, .ProjectTypeIDComboBox.SelectedValue, .RentalPropertyYNAnswerIDComboBox.SelectedValue, .RentalPropertyQtyTextBox.Value, .ResidenceStatusIDComboBox.SelectedValue, .SpouseResidenceStatusIDComboBox.SelectedValue, .ChildTaxCreditStatusIDComboBox.SelectedValue, .ResidenceNotesTextBox.Value, .SelfEmploymentYNAnswerIDComboBox.SelectedValue, .SelfEmploymentQtyTextBox.Value)

				' Success clears only this class's flag; the grids' dirty state is unaffected.
				If procResult.Success Then
					IsDirty = False
				Else
					If procResult.IsNotValidation Then
						MainForm.LogScreenProcResultError(procResult)
					End If
					MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
				End If

				_cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
				Return procResult.Success
			End With
		End Function

		''' <summary>
		''' Saves only when the grid is dirty. The counts are reset, then each row whose has-changed
		''' value is True and whose is-deleted value is not True is saved with its override
		''' complexity ID and row ID. This method sends no deletes. A failed row gets its error text
		''' and flag set and is copied into ErrorData, which Refresh_TaxReturnComplexityGrid later
		''' merges back into the reloaded rows.
		''' </summary>
		Public Function TaxReturnComplexityGrid_Save() As Boolean
			With _cfg.Fields
				If .TaxReturnComplexityGrid.IsDirty Then
					.TaxReturnComplexityGrid.ResetCounts()

					' Both columns are read as Boolean?. A Nothing in either makes the Where
					' condition Nothing, which excludes the row.
					For Each changedRow As DataRow In From changedRow1 In .TaxReturnComplexityGrid.Data
					                                  Let hasChanged = changedRow1.Field(Of Boolean?)(Fields.TaxReturnComplexityGrid_Columns.COLUMN_HASCHANGED.ColumnName)
					                                  Let isDeleted = changedRow1.Field(Of Boolean?)(Fields.TaxReturnComplexityGrid_Columns.COLUMN_ISDELETED.ColumnName)
					                                  Where hasChanged = True AndAlso isDeleted <> True
					                                  Select changedRow1
						' Each row is saved by its own call, so earlier rows stay saved even when
						' a later row fails.
						Dim procResult As ProcResult = RENNONOR.DataLayer.TaxReturnComplexity.Save(changedRow.Field(Of Integer?)(Silos.TaxReturnComplexity.Fields.OVERRIDEPROJECTCOMPLEXITYID), changedRow.Field(Of Integer?)(Silos.TaxReturnComplexity.Fields.TAXRETURNCOMPLEXITYID))

						If Not procResult.Success Then
							If procResult.IsNotValidation Then
								MainForm.LogScreenProcResultError(procResult)
							End If

							' The error text and flag are set on the grid row before it is
							' imported, so the ErrorData copy carries them.
							changedRow.SetField(Fields.TaxReturnComplexityGrid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage)
							changedRow.SetField(Fields.TaxReturnComplexityGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

							' Add a new Data table to track if errors occured when trying to save
							' and store only those Rows that have errors - this will be picked up during 
							'   refresh rows to add back to grid those who did not save successfully
							If .TaxReturnComplexityGrid.ErrorData Is Nothing Then
								' Clone copies the columns, including the added bookkeeping
								' columns, but no rows. It is made only on the first failure; an
								' ErrorData that is already present is added to rather than
								' replaced.
								.TaxReturnComplexityGrid.ErrorData = .TaxReturnComplexityGrid.Data.Clone()
							End If
							.TaxReturnComplexityGrid.ErrorData.ImportRow(changedRow)

							' ErrorCount and SuccessCount start from the ResetCounts call above,
							' so after the loop they cover only the rows sent in this save.
							.TaxReturnComplexityGrid.ErrorCount += 1
						Else
							.TaxReturnComplexityGrid.SuccessCount += 1
						End If


					Next
				End If

				' Returns the grid's IsSuccess, which is read whether or not any row was sent.
				Return .TaxReturnComplexityGrid.IsSuccess
			End With
		End Function


		''' <summary>
		''' Deletes the loaded return by TaxReturnID and reports failure the same way as the save
		''' methods: it logs when IsNotValidation is set, always shows the user message and returns
		''' False. Unlike the save methods, it neither clears IsDirty nor updates
		''' HasRowVersionValidation.
		''' </summary>
		Public Function Delete() As Boolean
			Dim procResult As ProcResult = RENNONOR.DataLayer.TaxReturn.Delete(_cfg.Fields.TaxReturnID)
			If procResult.Success Then
				Return True
			Else
				If procResult.IsNotValidation Then
					MainForm.LogScreenProcResultError(procResult)
				End If
				MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
				Return False
			End If
		End Function

	End Class
End Namespace
