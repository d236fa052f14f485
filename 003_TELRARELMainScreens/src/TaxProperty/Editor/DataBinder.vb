' Binds a tax-property editing screen to the data layer. It loads one tax property record, or none
' when a new property is being added, into SCREENDATA. It then fills the fields and lookup combo
' boxes in _cfg.Fields, checks entered amounts against their minimums, and saves or deletes
' through RENNONOR.DataLayer.TaxProperty. RefreshControls is the loading entry point and calls
' LoadScreenData itself. When TaxPropertyID is set, it reads every value from the loaded record.
' When it is not, it derives a few flags from the address or tax return instead. _cfg.Fields and
' SCREENDATA are the state shared by all the methods, and IsDirty is cleared after a refresh and
' after a successful save.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxProperty.Editor
''' <summary>
''' Works entirely through the Configuration passed in, so several binders over different
''' configurations keep their screen values apart, though all of them write the same SCREENDATA
''' slots.
''' </summary>
Public Class DataBinder
    ''' <summary>
    ''' Supplies Fields, which holds both the screen controls and the key values such as
    ''' TaxPropertyID and TaxReturnID. It also supplies the spawn parameters and the IsInitialised,
    ''' IsAbortAndClose and HasRowVersionValidation flags that this class reads or writes.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Nothing in this class sets this to True. It is only cleared, here, at the end of
    ''' RefreshControls and after a successful Main_Save, so any code that sets it on user edits
    ''' must do so elsewhere.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        Me.IsDirty = False
    End Sub

    ''' <summary>
    ''' Loads the record selected by TaxPropertyID into SCREENDATA.CacheItem. A failed fetch throws.
    ''' A fetch that returns anything other than exactly one row also throws, passing True as the
    ''' second exception argument to tell it apart from the failure case. With no ID, the cache item
    ''' is set to Nothing, so a record loaded for an earlier property is not read again.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .TaxPropertyID IsNot Nothing Then
                Dim cacheItem = RENNONOR.DataLayer.TaxProperty.Get(.TaxPropertyID, Nothing)
                If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False, False)
                If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True, False)
                SCREENDATA.CacheItem = cacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Fills every control from the data layer. The first call, made before _cfg.IsInitialised is
    ''' set, clears all fields and takes the property and tax return IDs from the spawn parameters.
    ''' On later calls nothing is cleared, so with no TaxPropertyID the controls keep whatever the
    ''' user entered. With an ID, the values are overwritten from the freshly loaded record.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields

            ' Keeps change handlers from reacting to the values assigned below. It is switched
            ' back on both at the abort exit and at the normal end of the method.
            WFSV.IsSuppressEvents = True
            ' Every field and flag is reset here so that a new property starts empty. The later
            ' "If .TaxPropertyID IsNot Nothing" lines then leave these Nothing or False values in
            ' place for a new record.
            If Not _cfg.IsInitialised Then
                .HasProformaData = False
                .PrevConvertToRentDate = Nothing

                .PropertyAddressID = Nothing

                .PropertyShortAddress = Nothing


                .TaxPropertyID = Nothing


                .TaxReturnID = Nothing


                .ConvertToRentDateDatePicker.Value = Nothing

                .CurrencyIDComboBox.SelectedValue = Nothing
                .CurrentValueTextBox.Value = Nothing

                .EverRentedYNAnswerIDComboBox.SelectedValue = Nothing
                .LandValueTextBox.Value = Nothing
                .OtherIncomeAmtTextBox.Value = Nothing
                .OtherRelationshipTextTextBox.Value = Nothing
                .OwnershipPercentTextBox.Value = Nothing
                .PriorYearOtherIncomeAmtUSDTextBox.Value = Nothing
                .PriorYearRentAmtUSDTextBox.Value = Nothing

                .PropertyExpenseDocYNAnswerIDComboBox.SelectedValue = Nothing

                .PropertyExpenseYNAnswerIDComboBox.SelectedValue = Nothing

                .PropertyImprovementYNAnswerIDComboBox.SelectedValue = Nothing

                .PurchaseDateDatePicker.Value = Nothing
                .PurchasePriceTextBox.Value = Nothing
                .RentAmtTextBox.Value = Nothing
                .RentDaysTextBox.Value = Nothing
                .ResidentDaysTextBox.Value = Nothing

                .SharedOwnershipYNAnswerIDComboBox.SelectedValue = Nothing

                .TaxRelationshipIDComboBox.SelectedValue = Nothing

                .TSJTypeIDComboBox.SelectedValue = Nothing

                .CountryID_IsUK = False
                .HasBeenRented = False
                .HasBeenRentedAndNoProformaData = False
                .InclSpouse_IsNo = False
                .IsVersion1 = False
                .TaxReturnStatusID_IsFinal = False
                .VersionNo = Nothing

                ' After the reset, TaxPropertyID is taken from the spawn parameters. A Nothing
                ' value there means a new property is being created.
                .PropertyFullAddressTextBox.Value = Nothing

                'Initialize parent fields

                .TaxPropertyID = _cfg.SpawnParameters.TaxPropertyID

            End If
            ' Must follow the TaxPropertyID assignment above, because LoadScreenData decides from
            ' that ID whether to fetch a record or clear the cache item.
            LoadScreenData()

            ' When the abort flag is set, the method returns before any control is filled. Events
            ' are re-enabled first, but IsDirty is left unchanged.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            If .TaxPropertyID IsNot Nothing Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxProperty.Fields.HASPROFORMADATA, True)
            If .TaxPropertyID IsNot Nothing Then .PrevConvertToRentDate = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TaxProperty.Fields.CONVERTTORENTDATE, True)

            '> [GO] Set default value for parent fields

            If .TaxPropertyID IsNot Nothing Then .PropertyAddressID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxProperty.Fields.PROPERTYADDRESSID, True)

            If .TaxPropertyID IsNot Nothing Then .PropertyShortAddress = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxProperty.Fields.PROPERTYSHORTADDRESS, True)

            If .TaxPropertyID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxProperty.Fields.TAXRETURNID, True)
            ' A new property takes its tax return from the spawn parameters, and only on the first
            ' refresh. Later refreshes keep the TaxReturnID already held in Fields.
            If .TaxPropertyID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

            If .TaxPropertyID IsNot Nothing Then .ConvertToRentDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TaxProperty.Fields.CONVERTTORENTDATE, True)
            ' Each lookup list is fetched on every refresh, whether or not a record is loaded, and
            ' a failed fetch throws just as the main record does. The list is bound with
            ' Initialize, giving the ID column as the value and the code column as the text. Only
            ' then is SelectedValue set, so the stored ID can be matched against items that
            ' already exist.
            SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, False, Nothing)
            If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM, False, False)
            .CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, Silos.Currency.Fields.CURRENCYID,
                                    Silos.Currency.Fields.CURRENCYCODE)
            If .TaxPropertyID IsNot Nothing Then .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxProperty.Fields.CURRENCYID, True)
            If .TaxPropertyID IsNot Nothing Then .CurrentValueTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxProperty.Fields.CURRENTVALUE, True)
            ' The same YNAnswer list is fetched separately, with identical arguments, for each of
            ' the five yes/no combo boxes. Each result is stored in that combo's own SCREENDATA
            ' slot.
            SCREENDATA.EverRentedYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.EverRentedYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.EverRentedYNAnswerIDComboBox_CACHEITEM, False, False)
            .EverRentedYNAnswerIDComboBox.Initialize(SCREENDATA.EverRentedYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID,
                                    Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxPropertyID IsNot Nothing Then .EverRentedYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxProperty.Fields.EVERRENTEDYNANSWERID, True)
            If .TaxPropertyID IsNot Nothing Then .LandValueTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxProperty.Fields.LANDVALUE, True)
            If .TaxPropertyID IsNot Nothing Then .OtherIncomeAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxProperty.Fields.OTHERINCOMEAMT, True)
            If .TaxPropertyID IsNot Nothing Then .OtherRelationshipTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxProperty.Fields.OTHERRELATIONSHIPTEXT, True)
            If .TaxPropertyID IsNot Nothing Then .OwnershipPercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxProperty.Fields.OWNERSHIPPERCENT, True)
            If .TaxPropertyID IsNot Nothing Then .PriorYearOtherIncomeAmtUSDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxProperty.Fields.PRIORYEAROTHERINCOMEAMTUSD, True)
            If .TaxPropertyID IsNot Nothing Then .PriorYearRentAmtUSDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxProperty.Fields.PRIORYEARRENTAMTUSD, True)
            SCREENDATA.PropertyExpenseDocYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.PropertyExpenseDocYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.PropertyExpenseDocYNAnswerIDComboBox_CACHEITEM, False, False)
            .PropertyExpenseDocYNAnswerIDComboBox.Initialize(SCREENDATA.PropertyExpenseDocYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID,
                                    Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxPropertyID IsNot Nothing Then .PropertyExpenseDocYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxProperty.Fields.PROPERTYEXPENSEDOCYNANSWERID, True)
            SCREENDATA.PropertyExpenseYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.PropertyExpenseYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.PropertyExpenseYNAnswerIDComboBox_CACHEITEM, False, False)
            .PropertyExpenseYNAnswerIDComboBox.Initialize(SCREENDATA.PropertyExpenseYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID,
                                    Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxPropertyID IsNot Nothing Then .PropertyExpenseYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxProperty.Fields.PROPERTYEXPENSEYNANSWERID, True)
            SCREENDATA.PropertyImprovementYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.PropertyImprovementYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.PropertyImprovementYNAnswerIDComboBox_CACHEITEM, False, False)
            .PropertyImprovementYNAnswerIDComboBox.Initialize(SCREENDATA.PropertyImprovementYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID,
                                    Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxPropertyID IsNot Nothing Then .PropertyImprovementYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxProperty.Fields.PROPERTYIMPROVEMENTYNANSWERID, True)
            If .TaxPropertyID IsNot Nothing Then .PurchaseDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TaxProperty.Fields.PURCHASEDATE, True)
            If .TaxPropertyID IsNot Nothing Then .PurchasePriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxProperty.Fields.PURCHASEPRICE, True)
            If .TaxPropertyID IsNot Nothing Then .RentAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxProperty.Fields.RENTAMT, True)
            If .TaxPropertyID IsNot Nothing Then .RentDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxProperty.Fields.RENTDAYS, True)
            If .TaxPropertyID IsNot Nothing Then .ResidentDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxProperty.Fields.RESIDENTDAYS, True)
            SCREENDATA.SharedOwnershipYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.SharedOwnershipYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SharedOwnershipYNAnswerIDComboBox_CACHEITEM, False, False)
            .SharedOwnershipYNAnswerIDComboBox.Initialize(SCREENDATA.SharedOwnershipYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID,
                                    Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxPropertyID IsNot Nothing Then .SharedOwnershipYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxProperty.Fields.SHAREDOWNERSHIPYNANSWERID, True)
            SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxRelationship.Get(Nothing, False, Nothing)
            If Not SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM, False, False)
            .TaxRelationshipIDComboBox.Initialize(SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM.Data, Silos.TaxRelationship.Fields.TAXRELATIONSHIPID,
                                    Silos.TaxRelationship.Fields.TAXRELATIONSHIPNAME)
            If .TaxPropertyID IsNot Nothing Then .TaxRelationshipIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxProperty.Fields.TAXRELATIONSHIPID, True)
            SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(Nothing, False, Nothing)
            If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM, False, False)
            .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, Silos.TSJType.Fields.TSJTYPEID,
                                    Silos.TSJType.Fields.TSJTYPENAME)
            If .TaxPropertyID IsNot Nothing Then .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxProperty.Fields.TSJTYPEID, True)

            If .TaxPropertyID IsNot Nothing Then .CountryID_IsUK = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxProperty.Fields.COUNTRYID_ISUK, True)

            If .TaxPropertyID Is Nothing AndAlso .PropertyAddressID IsNot Nothing Then .CountryID_IsUK = RENNONOR.DataLayer.Address.Get(.PropertyAddressID, Nothing).GetSingleValue(Of Boolean)(Silos.Address.Fields.ISUK, True)

            If .TaxPropertyID IsNot Nothing Then .HasBeenRented = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxProperty.Fields.HASBEENRENTED, True)

            ' For a new property, the flag is derived from the chosen Ever Rented answer: that
            ' single answer is looked up and its ISYES column is read. For example, choosing an
            ' answer whose ISYES is true sets HasBeenRented to True, which adds the asterisk to
            ' the two captions below.
            If .TaxPropertyID Is Nothing AndAlso .EverRentedYNAnswerIDComboBox.SelectedValue IsNot Nothing Then .HasBeenRented = RENNONOR.DataLayer.YNAnswer.Get(False, .EverRentedYNAnswerIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(Silos.YNAnswer.Fields.ISYES, True)

            ' Both captions depend only on HasBeenRented. The asterisk suffix is the sole
            ' difference between the two branches.
            If .HasBeenRented = True Then
                .ConvertToRentDateDatePicker_Label.Caption = "Convert To Rent Date: *"
            Else
                .ConvertToRentDateDatePicker_Label.Caption = "Convert To Rent Date: "
            End If

            If .HasBeenRented = True Then
                .RentDaysTextBox_Label.Caption = "Rented Days: *"
            Else
                .RentDaysTextBox_Label.Caption = "Rented Days: "
            End If

            If .TaxPropertyID IsNot Nothing Then .HasBeenRentedAndNoProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxProperty.Fields.HASBEENRENTEDANDNOPROFORMADATA, True)

            ' For a new property, this flag is computed exactly like HasBeenRented, from the Ever
            ' Rented answer's ISYES value. Only a saved record supplies a value of its own, from
            ' its HASBEENRENTEDANDNOPROFORMADATA column.
            If .TaxPropertyID Is Nothing AndAlso .EverRentedYNAnswerIDComboBox.SelectedValue IsNot Nothing Then .HasBeenRentedAndNoProformaData = RENNONOR.DataLayer.YNAnswer.Get(False, .EverRentedYNAnswerIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(Silos.YNAnswer.Fields.ISYES, True)

            ' This flag, not HasBeenRented, controls the asterisks on the FMV and Purchase Price
            ' captions.
            If .HasBeenRentedAndNoProformaData = True Then
                .CurrentValueTextBox_Label.Caption = "FMV Value At Conversion: *"
            Else
                .CurrentValueTextBox_Label.Caption = "FMV Value At Conversion: "
            End If

            If .HasBeenRentedAndNoProformaData = True Then
                .PurchasePriceTextBox_Label.Caption = "Purchase Price: *"
            Else
                .PurchasePriceTextBox_Label.Caption = "Purchase Price: "
            End If

            If .TaxPropertyID IsNot Nothing Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxProperty.Fields.INCLSPOUSE_ISNO, True)

            ' For a new property, this flag and the three below are read from the tax return named
            ' by TaxReturnID. Each one makes its own TaxReturn_Simple fetch for the same ID.
            If .TaxPropertyID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)

            If .TaxPropertyID IsNot Nothing Then .IsVersion1 = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxProperty.Fields.ISVERSION1, True)

            If .TaxPropertyID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .IsVersion1 = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.ISVERSION1, True)

            ' The Ever Rented caption is marked with an asterisk only when IsVersion1 is True.
            If .IsVersion1 = True Then
                .EverRentedYNAnswerIDComboBox_Label.Caption = "Ever Rented?: *"
            Else
                .EverRentedYNAnswerIDComboBox_Label.Caption = "Ever Rented?: "
            End If

            If .TaxPropertyID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxProperty.Fields.TAXRETURNSTATUSID_ISFINAL, True)

            If .TaxPropertyID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)

            If .TaxPropertyID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxProperty.Fields.VERSIONNO, True)

            If .TaxPropertyID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(Silos.TaxReturn_Simple.Fields.VERSIONNO, True)

            If .TaxPropertyID IsNot Nothing Then .PropertyFullAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxProperty.Fields.PROPERTYFULLADDRESS, True)

            If .TaxPropertyID Is Nothing AndAlso .PropertyAddressID IsNot Nothing Then .PropertyFullAddressTextBox.Value = RENNONOR.DataLayer.Address.Get(.PropertyAddressID, Nothing).GetSingleValue(Of String)(Silos.Address.Fields.FULLADDRESS, True)


        End With

        ' Handlers resume and the dirty flag is cleared, so the values just loaded are not counted
        ' as user edits.
        WFSV.IsSuppressEvents = False
        Me.IsDirty = False
    End Sub

    ''' <summary>
    ''' Copies each date picker's current Value into its InitialValue, and only for these two
    ''' pickers. The value copied is whatever the picker holds at the moment of the call, so the
    ''' loaded dates are captured only if this runs after RefreshControls.
    ''' </summary>
    Public Sub SetControlInitialValues()
        With _cfg.Fields

            .ConvertToRentDateDatePicker.InitialValue = .ConvertToRentDateDatePicker.Value

            .PurchaseDateDatePicker.InitialValue = .PurchaseDateDatePicker.Value

        End With
    End Sub

    ''' <summary>
    ''' Returns the short address read from the record. It is Nothing for a new property, because
    ''' PropertyShortAddress is reset and never derived in that case.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
        Return _cfg.Fields.PropertyShortAddress
    End Function

    ''' <summary>
    ''' Checks each numeric field against the MinValue of its own control. Empty fields are skipped,
    ''' so leaving a field blank never produces a message. For example, a Rented Days value of -1
    ''' against a MinValue of 0 adds "* Rented Days is less than the minimum value (0)". All
    ''' failures are shown together in one box, one per line, and the result is True only when the
    ''' list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields

            Dim messages As New List(Of String)

            If Not .CurrentValueTextBox.Value Is Nothing AndAlso .CurrentValueTextBox.Value < .CurrentValueTextBox.MinValue Then
                messages.Add(String.Format("* FMV Value At Conversion is less than the minimum value ({0})", .CurrentValueTextBox.MinValue))
            End If

            If Not .LandValueTextBox.Value Is Nothing AndAlso .LandValueTextBox.Value < .LandValueTextBox.MinValue Then
                messages.Add(String.Format("* Land Value (optional) is less than the minimum value ({0})", .LandValueTextBox.MinValue))
            End If

            If Not .OtherIncomeAmtTextBox.Value Is Nothing AndAlso .OtherIncomeAmtTextBox.Value < .OtherIncomeAmtTextBox.MinValue Then
                messages.Add(String.Format("* Other Income is less than the minimum value ({0})", .OtherIncomeAmtTextBox.MinValue))
            End If

            If Not .OwnershipPercentTextBox.Value Is Nothing AndAlso .OwnershipPercentTextBox.Value < .OwnershipPercentTextBox.MinValue Then
                messages.Add(String.Format("* Ownership (%) is less than the minimum value ({0})", .OwnershipPercentTextBox.MinValue))
            End If

            If Not .PurchasePriceTextBox.Value Is Nothing AndAlso .PurchasePriceTextBox.Value < .PurchasePriceTextBox.MinValue Then
                messages.Add(String.Format("* Purchase Price is less than the minimum value ({0})", .PurchasePriceTextBox.MinValue))
            End If

            If Not .RentAmtTextBox.Value Is Nothing AndAlso .RentAmtTextBox.Value < .RentAmtTextBox.MinValue Then
                messages.Add(String.Format("* Rental Income is less than the minimum value ({0})", .RentAmtTextBox.MinValue))
            End If

            If Not .RentDaysTextBox.Value Is Nothing AndAlso .RentDaysTextBox.Value < .RentDaysTextBox.MinValue Then
                messages.Add(String.Format("* Rented Days is less than the minimum value ({0})", .RentDaysTextBox.MinValue))
            End If

            If Not .ResidentDaysTextBox.Value Is Nothing AndAlso .ResidentDaysTextBox.Value < .ResidentDaysTextBox.MinValue Then
                messages.Add(String.Format("* Resident Days is less than the minimum value ({0})", .ResidentDaysTextBox.MinValue))
            End If

            ' The box is shown only when at least one check failed. A successful check shows
            ' nothing and returns True.
            If messages.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, messages), False)
            End If

            Return messages.Count = 0
        End With
    End Function

    ''' <summary>
    ''' Sends every field to TaxProperty.Save by position, so the order of these arguments must
    ''' match that method's parameter list. The last two arguments are passed as Nothing. With a
    ''' Nothing TaxPropertyID, the same call is made for a new property.
    ''' </summary>
    Public Function Main_Save() As Boolean

        With _cfg.Fields
            Dim proresult = RENNONOR.DataLayer.TaxProperty.Save(
                         .TaxPropertyID,
                         .TaxReturnID,
                         .TSJTypeIDComboBox.SelectedValue,
                         .PropertyAddressID,
                         .RentDaysTextBox.Value,
                         .ResidentDaysTextBox.Value,
                         .ConvertToRentDateDatePicker.Value,
                         .CurrencyIDComboBox.SelectedValue,
                         .PurchaseDateDatePicker.Value,
                         .PurchasePriceTextBox.Value,
                         .CurrentValueTextBox.Value,
                         .LandValueTextBox.Value,
                         .RentAmtTextBox.Value,
                         .OtherIncomeAmtTextBox.Value,
                         .SharedOwnershipYNAnswerIDComboBox.SelectedValue,
                         .TaxRelationshipIDComboBox.SelectedValue,
                         .OtherRelationshipTextTextBox.Value,
                         .OwnershipPercentTextBox.Value,
                         .EverRentedYNAnswerIDComboBox.SelectedValue,
                         .PropertyImprovementYNAnswerIDComboBox.SelectedValue,
                         .PropertyExpenseDocYNAnswerIDComboBox.SelectedValue,
                         .PropertyExpenseYNAnswerIDComboBox.SelectedValue,
                         Nothing,
                         Nothing)

            ' On success, the ID returned by Save replaces TaxPropertyID. The next refresh then
            ' loads the saved record, and later saves and deletes use that ID. IsDirty is cleared
            ' only on this path.
            If proresult.Success Then
                .TaxPropertyID = proresult.ReturnValue
                Me.IsDirty = False
            Else
                ' Only failures that are not validation failures are logged. The user is shown the
                ' error message in every failure case.
                If proresult.IsNotValidation Then MainForm.LogScreenProcResultError(proresult)
                MessageBoxHelper.ShowOK(proresult.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Copied from the result whether or not the save succeeded, so callers can check the
            ' row-version outcome after a failed save.
            _cfg.HasRowVersionValidation = proresult.HasRowVersionValidation

            Return proresult.Success
        End With
    End Function
    ''' <summary>
    ''' Deletes the record with the current TaxPropertyID and returns True on success. On failure it
    ''' logs and shows the message just as Main_Save does. The fields and IsDirty are left unchanged
    ''' in both cases.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim proresult = RENNONOR.DataLayer.TaxProperty.Delete(_cfg.Fields.TaxPropertyID, Nothing, Nothing)
        If proresult.Success Then
            Return True
        Else
            If proresult.IsNotValidation Then MainForm.LogScreenProcResultError(proresult)
            MessageBoxHelper.ShowOK(proresult.UserErrorMessage(Nothing, Nothing), False)
            Return False
        End If
    End Function

End Class
End Namespace
