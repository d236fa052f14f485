' Binds a state tax payment editor's controls to stored data, and validates, saves and deletes
' that record. RefreshControls is the main path. On first load it resets the fields, then calls
' LoadScreenData to cache the payment row in SCREENDATA and fills each combo box from its own
' lookup query. It then copies values from the cached row when editing, or from the parent tax
' return when creating. Main_PreSave checks input, Main_Save writes the fields and keeps the
' returned ID, and Delete removes the row by that ID. The Configuration fields and IsDirty are the
' state shared with the rest of the screen.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxPayment_USState.Editor

	Public Class DataBinder
		''' <summary>
		''' Holds the shared field set, spawn parameters and the IsInitialised, IsAbortAndClose and
		''' HasRowVersionValidation flags that this class reads and writes.
		''' </summary>
		Private ReadOnly _cfg As Configuration
#Region "PROPERTIES"
		''' <summary>
		''' Cleared after every full refresh and after a successful save; nothing in this class sets
		''' it to True.
		''' </summary>
		Public Property IsDirty As Boolean = False
#End Region

#Region "CONSTRUCTOR"
		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration
			Me.IsDirty = False
		End Sub
#End Region

#Region "LOAD CACHED SCREEN DATA (ON INITIALISE)"
		''' <summary>
		''' With a TaxPaymentID, the fetch must succeed and return exactly one row, or a
		''' ScreenDataException is thrown (passing True marks the not-single-row case). With no ID
		''' the cache is cleared, so a new record has no row to read.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .TaxPaymentID IsNot Nothing Then
					Dim screenData = RENNONOR.DataLayer.TaxPayment.Get(.TaxPaymentID)
					If Not screenData.Success Then Throw New ScreenDataException(screenData)
					If Not screenData.IsSingleRow Then Throw New ScreenDataException(screenData, True)
					TaxPayment_USState.Editor.SCREENDATA.CacheItem = screenData
				Else
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub
#End Region
#Region "SET FIELD VALUES"
		Public Sub RefreshControls()
			With _cfg.Fields
				' Suppresses events so that setting SelectedValue and Value below does not fire
				' change handlers; the early return below turns suppression off again.
				WFSV.IsSuppressEvents = True

				' Runs only on first load: clears every field, then takes the ID from the spawn
				' parameters. Later refreshes keep the current TaxPaymentID, so a refresh after a
				' save reloads the saved row.
				If Not _cfg.IsInitialised Then
					.TaxPaymentID = Nothing
					.TaxReturnID = Nothing
					.PaymentBasisTypeIDComboBox.SelectedValue = Nothing
					.TaxAmtTextBox.Value = Nothing
					.TaxDateDatePicker.Value = Nothing
					.TaxPaymentTypeIDComboBox.SelectedValue = Nothing
					.TSJTypeIDComboBox.SelectedValue = Nothing
					.USStateIDComboBox.SelectedValue = Nothing

					.InclSpouse_IsNo = False
					.IsVersion2OrGreater = False
					.TaxPaymentTypeID_IsPayment = False
					.TaxReturnStatusID_IsFinal = False
					.VersionNo = Nothing

					.TaxPaymentID = _cfg.SpawnParameters.TaxPaymentID
				End If

				LoadScreenData()
				' Stops before any binding if the screen has been flagged to close.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Return
				End If

				' For an existing record, the parent return comes from the cached payment row.
				If .TaxPaymentID IsNot Nothing Then
					.TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxPayment.Fields.TAXRETURNID)
				End If
				' For a new record on first load, the parent return comes from the spawn
				' parameters. On a later refresh of an unsaved record, the TaxReturnID already in
				' Fields is kept.
				If .TaxPaymentID Is Nothing AndAlso Not _cfg.IsInitialised Then
					.TaxReturnID = _cfg.SpawnParameters.TaxReturnID
				End If

				' Each lookup list is queried again on every refresh, stored in SCREENDATA and
				' must succeed before binding. A selection is applied only for an existing record,
				' so a new record starts with the combos empty.
				SCREENDATA.PaymentBasisTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.PaymentBasisType.Get(Nothing, 2)
				If Not SCREENDATA.PaymentBasisTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.PaymentBasisTypeIDComboBox_CACHEITEM)
				.PaymentBasisTypeIDComboBox.Initialize(SCREENDATA.PaymentBasisTypeIDComboBox_CACHEITEM.Data, DAL.Silos.PaymentBasisType.Fields.PAYMENTBASISTYPEID, DAL.Silos.PaymentBasisType.Fields.PAYMENTBASISTYPENAME)
				If .TaxPaymentID IsNot Nothing Then .PaymentBasisTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxPayment.Fields.PAYMENTBASISTYPEID)

				If .TaxPaymentID IsNot Nothing Then .TaxAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.TaxPayment.Fields.TAXAMT)

				If .TaxPaymentID IsNot Nothing Then .TaxDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.TaxPayment.Fields.TAXDATE)

				SCREENDATA.TaxPaymentTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxPaymentType.Get
				If Not SCREENDATA.TaxPaymentTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TaxPaymentTypeIDComboBox_CACHEITEM)
				.TaxPaymentTypeIDComboBox.Initialize(SCREENDATA.TaxPaymentTypeIDComboBox_CACHEITEM.Data, DAL.Silos.TaxPaymentType.Fields.TAXPAYMENTTYPEID, DAL.Silos.TaxPaymentType.Fields.TAXPAYMENTTYPENAME)
				If .TaxPaymentID IsNot Nothing Then .TaxPaymentTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxPayment.Fields.TAXPAYMENTTYPEID)

				SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(, False)
				If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM)
				.TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, DAL.Silos.TSJType.Fields.TSJTYPEID, DAL.Silos.TSJType.Fields.TSJTYPENAME)
				If .TaxPaymentID IsNot Nothing Then .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxPayment.Fields.TSJTYPEID)

				SCREENDATA.USStateIDComboBox_CACHEITEM = RENNONOR.DataLayer.USState.Get(, False)
				If Not SCREENDATA.USStateIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.USStateIDComboBox_CACHEITEM)
				.USStateIDComboBox.Initialize(SCREENDATA.USStateIDComboBox_CACHEITEM.Data, DAL.Silos.USState.Fields.USSTATEID, DAL.Silos.USState.Fields.USSTATENAME)
				If .TaxPaymentID IsNot Nothing Then .USStateIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxPayment.Fields.USSTATEID)

				If .TaxPaymentID IsNot Nothing Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxPayment.Fields.INCLSPOUSE_ISNO)
				' A new record takes these flags from its parent return through TaxReturn_Simple.
				' Each such line runs its own query for the same TaxReturnID.
				If .TaxPaymentID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO)

				If .TaxPaymentID IsNot Nothing Then .IsVersion2OrGreater = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxPayment.Fields.ISVERSION2ORGREATER)
				If .TaxPaymentID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .IsVersion2OrGreater = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.ISVERSION2ORGREATER)

				' The trailing asterisk marks the field as required in the caption; here it
				' depends on IsVersion2OrGreater.
				If .IsVersion2OrGreater Then
					.TaxPaymentTypeIDComboBox_Label.Caption = "Payment or Refund?: *"
				Else
					.TaxPaymentTypeIDComboBox_Label.Caption = "Payment or Refund?: "
				End If

				If .TaxPaymentID IsNot Nothing Then .TaxPaymentTypeID_IsPayment = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxPayment.Fields.TAXPAYMENTTYPEID_ISPAYMENT)
				' For a new record the combo was cleared on first load, so this lookup runs only
				' when a type is already selected. It then reads that type's ISPAYMENT flag.
				If .TaxPaymentID Is Nothing AndAlso .TaxPaymentTypeIDComboBox.SelectedValue IsNot Nothing Then .TaxPaymentTypeID_IsPayment = RENNONOR.DataLayer.TaxPaymentType.Get(.TaxPaymentTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(DAL.Silos.TaxPaymentType.Fields.ISPAYMENT)

				If .TaxPaymentTypeID_IsPayment Then
					.PaymentBasisTypeIDComboBox_Label.Caption = "Reason for Payment: *"
				Else
					.PaymentBasisTypeIDComboBox_Label.Caption = "Reason for Payment: "
				End If

				If .TaxPaymentID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxPayment.Fields.TAXRETURNSTATUSID_ISFINAL)
				If .TaxPaymentID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL)

				If .TaxPaymentID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxPayment.Fields.VERSIONNO)
				If .TaxPaymentID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO)

				WFSV.IsSuppressEvents = False
				IsDirty = False
			End With
		End Sub
#End Region
#Region "ACTIONS FOR SPECIFIC CONTROLS"
		''' <summary>
		''' Copies the bound date into InitialValue. Call it after RefreshControls so it captures
		''' the loaded value.
		''' </summary>
		Public Sub SetControlInitialValues()
			With _cfg.Fields
				.TaxDateDatePicker.InitialValue = .TaxDateDatePicker.Value
			End With
		End Sub


#End Region

#Region "BROWSER TASKS"
		Public Function Main_PreSave() As Boolean

			With _cfg.Fields
				Dim Invalid As New List(Of String)

				' An empty amount passes; only a value below MinValue fails. For example, with
				' MinValue 0 an amount of -5 adds one message.
				If .TaxAmtTextBox.Value IsNot Nothing AndAlso .TaxAmtTextBox.Value < .TaxAmtTextBox.MinValue Then
					Invalid.Add($"* Tax Amt is less than the minimum value ({ .TaxAmtTextBox.MinValue})")
				End If

				' Shows all messages in one box, one per line, and returns True only when none
				' were added.
				If Invalid.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, Invalid), False)
				Main_PreSave = (Invalid.Count = 0)
			End With
		End Function

		Public Function Main_Save() As Boolean


			With _cfg.Fields
				' TaxPaymentID is Nothing for a new record. On success, ReturnValue becomes the
				' ID, so later saves and Delete use the stored row.
				Dim result As DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxPayment_USState.Save(.TaxPaymentID, .TaxReturnID, .TSJTypeIDComboBox.SelectedValue, .PaymentBasisTypeIDComboBox.SelectedValue, .TaxPaymentTypeIDComboBox.SelectedValue, .USStateIDComboBox.SelectedValue, .TaxDateDatePicker.Value, .TaxAmtTextBox.Value)

				If result.Success Then
					.TaxPaymentID = result.ReturnValue
					Me.IsDirty = False
				Else
					' Only failures that are not validation errors are logged; the user sees the
					' error message in both cases.
					If result.IsNotValidation Then
						MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_USState\TaxPayment_USState.Editor\DataBinder.vb", "Main_Save")
					End If
					MessageBoxHelper.ShowOK(result.UserErrorMessage())
				End If

				' Copied whether the save succeeded or failed, so the caller can see a row version
				' conflict.
				_cfg.HasRowVersionValidation = result.HasRowVersionValidation
				Return result.Success
			End With
		End Function

		Public Function Delete() As Boolean
			' Deletes through the TaxPayment data layer using the current TaxPaymentID. On failure
			' it logs non-validation errors, shows the message and returns False.
			Dim result As DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxPayment.Delete(_cfg.Fields.TaxPaymentID)
			If result.Success Then
				Return True
			Else
				If result.IsNotValidation Then
					MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_USState\TaxPayment_USState.Editor\DataBinder.vb", "Delete")
				End If
				MessageBoxHelper.ShowOK(result.UserErrorMessage())
				Return False
			End If
		End Function
#End Region

	End Class
End Namespace
