' Loads one tax return's marital status and spouse details into a screen's controls and saves them
' back. RefreshControls resets the screen's fields on first load and then calls LoadScreenData,
' which puts the return's single row in SCREENDATA.CacheItem. It then fills each lookup combo box
' from its own data-layer call and copies the row's stored values into the controls.
' SetControlInitialValues copies what the five date pickers currently hold into their
' InitialValue, so it captures loaded data only when run after RefreshControls. Main_PreSave gates
' the save, and Main_Save sends every control value to the data layer, keeps the returned id and
' clears IsDirty on success.
Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework


Namespace TaxReturn_MaritalStatus.Editor
    ''' <summary>
    ''' Holds no control state of its own apart from IsDirty. Every value it reads or writes lives
    ''' in the configuration's Fields, in SCREENDATA or in the WFSV event-suppression flag.
    ''' </summary>
    Public Class DataBinder
#Region "Shared Objects"
        ''' <summary>
        ''' Set once by the constructor and never replaced. It supplies Fields, SpawnParameters and
        ''' the IsInitialised and IsAbortAndClose flags, and it receives HasRowVersionValidation
        ''' after each save.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#End Region
#Region "Constructor"
        ''' <summary>
        ''' This class only ever sets the flag to False: at construction, at the end of a successful
        ''' refresh and after a successful save.
        ''' </summary>
        Public Property IsDirty As Boolean = False
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub
#End Region
#Region "RefreshControls Methods"
        ''' <summary>
        ''' With a TaxReturnID it fetches that return's row and keeps it in SCREENDATA.CacheItem.
        ''' Without one it clears the cache, which is why RefreshControls guards every read of the
        ''' cache with a TaxReturnID check.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .TaxReturnID.HasValue Then
                    Dim cacheItem As CacheItem = RENNONOR.DataLayer.TaxReturn_MaritalStatus.Get(.TaxReturnID)
                    ' A failed fetch throws with the flag False, while a successful fetch that
                    ' does not yield exactly one row throws with it True, so callers can tell the
                    ' two cases apart.
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False)
                    If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)
                    SCREENDATA.CacheItem = cacheItem
                Else
                    ' Clearing the cache for a new return keeps a row from an earlier load from
                    ' being read by mistake.
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub
        ''' <summary>
        ''' Fills every control in a fixed order: scalar flags, then each field, with each combo box
        ''' bound to its lookup list before its value is selected. Any failed data call throws a
        ''' ScreenDataException, which leaves the controls partly filled.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields
                ' Raised before any control is touched and lowered on every exit path: the normal
                ' end, the abort return and the Catch block that rethrows.
                WFSV.IsSuppressEvents = True
                Try

                ' On first load every field and control is blanked and TaxReturnID is taken from
                ' the spawn parameters. Once the screen is initialised this block is skipped, so a
                ' later refresh reloads whatever TaxReturnID currently holds, such as the id
                ' written by Main_Save.
                If Not _cfg.IsInitialised Then
                    .ClientID = Nothing
                    .HasPrevYearMaritalStatusData = False
                    .HasProformaData = False
                    .IsNotValidNationality = False
                    .IsPlaceholderSpouseSocialSecurityNo = False
                    .IsProformaMaritalStatus = False
                    .PrevInclSpouseYNAnswerID = Nothing
                    .PrevIsProformaMaritalStatus = False
                    .TaxReturnID = Nothing
                    .TaxReturnStatusID_IsFinal = False
                    .VersionNo = Nothing

                    .CompositeSpouseSocialSecurityNoTextBox.Value = Nothing
                    .InclSpouseYNAnswerIDComboBox.SelectedValue = Nothing
                    .MaritalStatusIDComboBox.SelectedValue = Nothing
                    .MaritalStatusTextTextBox.Value = Nothing
                    .SpouseAmericanOrGreenCardYNAnswerIDComboBox.SelectedValue = Nothing
                    .SpouseBirthDateDatePicker.Value = Nothing
                    .SpouseDeductionIDComboBox.SelectedValue = Nothing
                    .SpouseEmailAddressTextBox.Value = Nothing
                    .SpouseFirstNameTextBox.Value = Nothing
                    .SpouseForeignIncomeYNAnswerIDComboBox.SelectedValue = Nothing
                    .SpouseGreenCardYNAnswerIDComboBox.SelectedValue = Nothing
                    .SpouseLastNameTextBox.Value = Nothing
                    .SpouseLivedUSEndDateDatePicker.Value = Nothing
                    .SpouseLivedUSStartDateDatePicker.Value = Nothing
                    .SpouseLivedUSYNAnswerIDComboBox.SelectedValue = Nothing
                    .SpouseLivedWithEndDateDatePicker.Value = Nothing
                    .SpouseLivedWithIDComboBox.SelectedValue = Nothing
                    .SpouseLivedWithStartDateDatePicker.Value = Nothing
                    .SpouseMiddleNameTextBox.Value = Nothing
                    .SpouseNationalityCountry1IDComboBox.SelectedValue = Nothing
                    .SpouseNationalityCountry2IDComboBox.SelectedValue = Nothing
                    .SpouseNationalityCountry3IDComboBox.SelectedValue = Nothing
                    .SpouseNationalityTypeIDComboBox.SelectedValue = Nothing
                    .SpouseOccupationTextBox.Value = Nothing
                    .SpouseVisaTypeIDComboBox.SelectedValue = Nothing
                    .SpouseVisaTypeTextTextBox.Value = Nothing

                    ' A Nothing id here means a new return: the cache stays empty and every
                    ' control keeps the blank value set above.
                    .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
                End If

                LoadScreenData()

                ' Checked after the load. When the flag is set, the method lowers the suppression
                ' flag and returns before any control is filled, leaving IsDirty unchanged.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Return
                End If

                ' Each of the following reads is guarded separately because SCREENDATA.CacheItem
                ' is Nothing whenever TaxReturnID is Nothing.
                If .TaxReturnID IsNot Nothing Then
                    .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.CLIENTID)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .HasPrevYearMaritalStatusData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_MaritalStatus.Fields.HASPREVYEARMARITALSTATUSDATA)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_MaritalStatus.Fields.HASPROFORMADATA)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_MaritalStatus.Fields.ISNOTVALIDNATIONALITY)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .IsPlaceholderSpouseSocialSecurityNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_MaritalStatus.Fields.ISPLACEHOLDERSPOUSESOCIALSECURITYNO)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .IsProformaMaritalStatus = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_MaritalStatus.Fields.ISPROFORMAMARITALSTATUS)
                End If
                ' For a new return on first load the flag ends up False. Main_Save reads it
                ' through .Value, so it has to hold a value by the time a save happens.
                If .TaxReturnID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .IsProformaMaritalStatus = False
                End If
                If .TaxReturnID IsNot Nothing Then
                    ' Reads the same INCLSPOUSEYNANSWERID column that later selects
                    ' InclSpouseYNAnswerIDComboBox, so the loaded answer is still available after
                    ' the user changes the combo.
                    .PrevInclSpouseYNAnswerID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.INCLSPOUSEYNANSWERID)
                End If
                If .TaxReturnID IsNot Nothing Then
                    ' Same column as IsProformaMaritalStatus above, kept separately as the value
                    ' the return was loaded with.
                    .PrevIsProformaMaritalStatus = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_MaritalStatus.Fields.ISPROFORMAMARITALSTATUS)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_MaritalStatus.Fields.TAXRETURNSTATUSID_ISFINAL)
                End If
                If .TaxReturnID IsNot Nothing Then
                    ' Taken from the same row as the other fields, so it matches the data now on
                    ' screen.
                    .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.VERSIONNO)
                End If

                If .TaxReturnID IsNot Nothing Then
                    .CompositeSpouseSocialSecurityNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn_MaritalStatus.Fields.COMPOSITESPOUSESOCIALSECURITYNO)
                End If
                ' Each combo box gets its own data-layer call and its own SCREENDATA slot, even
                ' where the arguments repeat: five YNAnswer lists and three Country lists. The
                ' selection is set only after Initialize, so the list holding that id is bound
                ' first.
                SCREENDATA.InclSpouseYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
                ' Fails the same way as LoadScreenData's fetch error, with the flag False; the
                ' Catch below re-enables events before rethrowing.
                If Not SCREENDATA.InclSpouseYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.InclSpouseYNAnswerIDComboBox_CACHEITEM, False)
                .InclSpouseYNAnswerIDComboBox.Initialize(SCREENDATA.InclSpouseYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID IsNot Nothing Then
                    .InclSpouseYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.INCLSPOUSEYNANSWERID)
                End If
                ' Unlike the YNAnswer lists, this lookup takes no arguments; Initialize binds
                ' MARITALSTATUSID as the value and MARITALSTATUSNAME as the displayed text.
                SCREENDATA.MaritalStatusIDComboBox_CACHEITEM = RENNONOR.DataLayer.MaritalStatus.Get()
                If Not SCREENDATA.MaritalStatusIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.MaritalStatusIDComboBox_CACHEITEM, False)
                .MaritalStatusIDComboBox.Initialize(SCREENDATA.MaritalStatusIDComboBox_CACHEITEM.Data, Silos.MaritalStatus.Fields.MARITALSTATUSID, Silos.MaritalStatus.Fields.MARITALSTATUSNAME)
                If .TaxReturnID IsNot Nothing Then
                    .MaritalStatusIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.MARITALSTATUSID)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .MaritalStatusTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn_MaritalStatus.Fields.MARITALSTATUSTEXT)
                End If
                SCREENDATA.SpouseAmericanOrGreenCardYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
                If Not SCREENDATA.SpouseAmericanOrGreenCardYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SpouseAmericanOrGreenCardYNAnswerIDComboBox_CACHEITEM, False)
                .SpouseAmericanOrGreenCardYNAnswerIDComboBox.Initialize(SCREENDATA.SpouseAmericanOrGreenCardYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID IsNot Nothing Then
                    .SpouseAmericanOrGreenCardYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEAMERICANORGREENCARDYNANSWERID)
                End If
                If .TaxReturnID IsNot Nothing Then
                    ' Date pickers take a nullable DateTime, so a missing birth date in the row
                    ' leaves the picker empty.
                    .SpouseBirthDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEBIRTHDATE)
                End If
                ' Bound to SPOUSEDEDUCTIONID as the value and SPOUSEDEDUCTIONNAME as the text,
                ' then selected from the return's stored id.
                SCREENDATA.SpouseDeductionIDComboBox_CACHEITEM = RENNONOR.DataLayer.SpouseDeduction.Get()
                If Not SCREENDATA.SpouseDeductionIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SpouseDeductionIDComboBox_CACHEITEM, False)
                .SpouseDeductionIDComboBox.Initialize(SCREENDATA.SpouseDeductionIDComboBox_CACHEITEM.Data, Silos.SpouseDeduction.Fields.SPOUSEDEDUCTIONID, Silos.SpouseDeduction.Fields.SPOUSEDEDUCTIONNAME)
                If .TaxReturnID IsNot Nothing Then
                    .SpouseDeductionIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEDEDUCTIONID)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .SpouseEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEEMAILADDRESS)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .SpouseFirstNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEFIRSTNAME)
                End If
                SCREENDATA.SpouseForeignIncomeYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
                If Not SCREENDATA.SpouseForeignIncomeYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SpouseForeignIncomeYNAnswerIDComboBox_CACHEITEM, False)
                .SpouseForeignIncomeYNAnswerIDComboBox.Initialize(SCREENDATA.SpouseForeignIncomeYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID IsNot Nothing Then
                    .SpouseForeignIncomeYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEFOREIGNINCOMEYNANSWERID)
                End If
                SCREENDATA.SpouseGreenCardYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
                If Not SCREENDATA.SpouseGreenCardYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SpouseGreenCardYNAnswerIDComboBox_CACHEITEM, False)
                .SpouseGreenCardYNAnswerIDComboBox.Initialize(SCREENDATA.SpouseGreenCardYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID IsNot Nothing Then
                    .SpouseGreenCardYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEGREENCARDYNANSWERID)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .SpouseLastNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELASTNAME)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .SpouseLivedUSEndDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELIVEDUSENDDATE)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .SpouseLivedUSStartDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELIVEDUSSTARTDATE)
                End If
                SCREENDATA.SpouseLivedUSYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
                If Not SCREENDATA.SpouseLivedUSYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SpouseLivedUSYNAnswerIDComboBox_CACHEITEM, False)
                .SpouseLivedUSYNAnswerIDComboBox.Initialize(SCREENDATA.SpouseLivedUSYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
                If .TaxReturnID IsNot Nothing Then
                    .SpouseLivedUSYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELIVEDUSYNANSWERID)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .SpouseLivedWithEndDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELIVEDWITHENDDATE)
                End If
                ' The lived-with list is loaded between the end-date and start-date pickers; both
                ' pickers are filled directly from the row without any lookup.
                SCREENDATA.SpouseLivedWithIDComboBox_CACHEITEM = RENNONOR.DataLayer.LivedWith.Get()
                If Not SCREENDATA.SpouseLivedWithIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SpouseLivedWithIDComboBox_CACHEITEM, False)
                .SpouseLivedWithIDComboBox.Initialize(SCREENDATA.SpouseLivedWithIDComboBox_CACHEITEM.Data, Silos.LivedWith.Fields.LIVEDWITHID, Silos.LivedWith.Fields.LIVEDWITHNAME)
                If .TaxReturnID IsNot Nothing Then
                    .SpouseLivedWithIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELIVEDWITHID)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .SpouseLivedWithStartDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSELIVEDWITHSTARTDATE)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .SpouseMiddleNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEMIDDLENAME)
                End If
                ' The three nationality combos each bind their own Country result, so each keeps a
                ' separate list and a separate selection from columns 1, 2 and 3 of the row.
                SCREENDATA.SpouseNationalityCountry1IDComboBox_CACHEITEM = RENNONOR.DataLayer.Country.Get(Nothing, False, False, True)
                If Not SCREENDATA.SpouseNationalityCountry1IDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SpouseNationalityCountry1IDComboBox_CACHEITEM, False)
                .SpouseNationalityCountry1IDComboBox.Initialize(SCREENDATA.SpouseNationalityCountry1IDComboBox_CACHEITEM.Data, Silos.Country.Fields.COUNTRYID, Silos.Country.Fields.COUNTRYNAME)
                If .TaxReturnID IsNot Nothing Then
                    .SpouseNationalityCountry1IDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSENATIONALITYCOUNTRY1ID)
                End If
                SCREENDATA.SpouseNationalityCountry2IDComboBox_CACHEITEM = RENNONOR.DataLayer.Country.Get(Nothing, False, False, True)
                If Not SCREENDATA.SpouseNationalityCountry2IDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SpouseNationalityCountry2IDComboBox_CACHEITEM, False)
                .SpouseNationalityCountry2IDComboBox.Initialize(SCREENDATA.SpouseNationalityCountry2IDComboBox_CACHEITEM.Data, Silos.Country.Fields.COUNTRYID, Silos.Country.Fields.COUNTRYNAME)
                If .TaxReturnID IsNot Nothing Then
                    .SpouseNationalityCountry2IDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSENATIONALITYCOUNTRY2ID)
                End If
                SCREENDATA.SpouseNationalityCountry3IDComboBox_CACHEITEM = RENNONOR.DataLayer.Country.Get(Nothing, False, False, True)
                If Not SCREENDATA.SpouseNationalityCountry3IDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SpouseNationalityCountry3IDComboBox_CACHEITEM, False)
                .SpouseNationalityCountry3IDComboBox.Initialize(SCREENDATA.SpouseNationalityCountry3IDComboBox_CACHEITEM.Data, Silos.Country.Fields.COUNTRYID, Silos.Country.Fields.COUNTRYNAME)
                If .TaxReturnID IsNot Nothing Then
                    .SpouseNationalityCountry3IDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSENATIONALITYCOUNTRY3ID)
                End If
                ' The nationality type is loaded after the three country combos, and its selection
                ' comes from SPOUSENATIONALITYTYPEID.
                SCREENDATA.SpouseNationalityTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.NationalityType.Get()
                If Not SCREENDATA.SpouseNationalityTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SpouseNationalityTypeIDComboBox_CACHEITEM, False)
                .SpouseNationalityTypeIDComboBox.Initialize(SCREENDATA.SpouseNationalityTypeIDComboBox_CACHEITEM.Data, Silos.NationalityType.Fields.NATIONALITYTYPEID, Silos.NationalityType.Fields.NATIONALITYTYPENAME)
                If .TaxReturnID IsNot Nothing Then
                    .SpouseNationalityTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSENATIONALITYTYPEID)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .SpouseOccupationTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEOCCUPATION)
                End If
                ' The visa type combo and the free-text visa box that follows are filled from two
                ' separate columns, SPOUSEVISATYPEID and SPOUSEVISATYPETEXT.
                SCREENDATA.SpouseVisaTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.VisaType.Get()
                If Not SCREENDATA.SpouseVisaTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SpouseVisaTypeIDComboBox_CACHEITEM, False)
                .SpouseVisaTypeIDComboBox.Initialize(SCREENDATA.SpouseVisaTypeIDComboBox_CACHEITEM.Data, Silos.VisaType.Fields.VISATYPEID, Silos.VisaType.Fields.VISATYPENAME)
                If .TaxReturnID IsNot Nothing Then
                    .SpouseVisaTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEVISATYPEID)
                End If
                If .TaxReturnID IsNot Nothing Then
                    .SpouseVisaTypeTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TaxReturn_MaritalStatus.Fields.SPOUSEVISATYPETEXT)
                End If
                ' Clearing IsDirty after re-enabling events discards any change recorded while the
                ' controls were being filled, so a freshly loaded screen starts out clean.
                WFSV.IsSuppressEvents = False
                IsDirty = False
                Catch
                    WFSV.IsSuppressEvents = False
                    Throw
                End Try
            End With
        End Sub
#End Region
#Region "Handle SetControlInitialValues Methods"
        ''' <summary>
        ''' Only the five date pickers get an InitialValue here; each receives the value
        ''' RefreshControls placed in it, or Nothing for a new return.
        ''' </summary>
        Public Sub SetControlInitialValues()
            With _cfg.Fields
                .SpouseBirthDateDatePicker.InitialValue = .SpouseBirthDateDatePicker.Value
                .SpouseLivedUSEndDateDatePicker.InitialValue = .SpouseLivedUSEndDateDatePicker.Value
                .SpouseLivedUSStartDateDatePicker.InitialValue = .SpouseLivedUSStartDateDatePicker.Value
                .SpouseLivedWithEndDateDatePicker.InitialValue = .SpouseLivedWithEndDateDatePicker.Value
                .SpouseLivedWithStartDateDatePicker.InitialValue = .SpouseLivedWithStartDateDatePicker.Value
            End With
        End Sub
#End Region
#Region "Handle Main_Save Methods"
        ''' <summary>
        ''' Messages are gathered in a list of strings. If any are present they appear together in
        ''' one box, joined by CRLF, and the function returns False. With the list left empty, as
        ''' here, it always returns True.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim stringBuilder As New List(Of String)

                If stringBuilder.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, stringBuilder))
                Return (stringBuilder.Count = 0)
            End With
        End Function
        ''' <summary>
        ''' Passes TaxReturnID followed by every control value, with the text boxes cast to String
        ''' and Nothing for TaxReturnStatusID and the return value. It returns the ProcResult's
        ''' Success, so a False result means the user has already been shown the error.
        ''' </summary>
        Public Function Main_Save() As Boolean
            With _cfg.Fields
                'Save data
                Dim procResult As ProcResult = RENNONOR.DataLayer.TaxReturn_MaritalStatus.Save(
                                    .TaxReturnID,
                                .MaritalStatusIDComboBox.SelectedValue, 'MaritalStatusid
                                CType(.MaritalStatusTextTextBox.Value, String), 'MaritalStatusText
                                CType(.SpouseFirstNameTextBox.Value, String), 'SpouseFirstName
                                CType(.SpouseMiddleNameTextBox.Value, String), 'SpouseMiddleName
                                CType(.SpouseLastNameTextBox.Value, String), 'SpouseLastName
                                .SpouseAmericanOrGreenCardYNAnswerIDComboBox.SelectedValue, 'SpouseAmericanOrGreenCardYNAnswerID
                                .SpouseNationalityTypeIDComboBox.SelectedValue, 'SpouseNationalityTypeID
                                .SpouseNationalityCountry1IDComboBox.SelectedValue, 'SpouseNationalityCountry1ID
                                .SpouseNationalityCountry2IDComboBox.SelectedValue, 'SpouseNationalityCountry2ID
                                .SpouseNationalityCountry3IDComboBox.SelectedValue, 'SpouseNationalityCountry3ID
                                .SpouseGreenCardYNAnswerIDComboBox.SelectedValue, 'SpouseGreenCardYNAnswerID
                                .SpouseLivedUSYNAnswerIDComboBox.SelectedValue, 'SpouseLivedUSYNAnswerID
                                .SpouseLivedUSStartDateDatePicker.Value, 'SpouseLivedUSStartDate
                                .SpouseLivedUSEndDateDatePicker.Value, 'SpouseLivedUSEndDate
                                .SpouseVisaTypeIDComboBox.SelectedValue, 'SpouseVisaTypeID
                                CType(.SpouseVisaTypeTextTextBox.Value, String), 'SpouseVisaTypeText
                                .SpouseBirthDateDatePicker.Value, 'SpouseBirthDate
                                CType(.CompositeSpouseSocialSecurityNoTextBox.Value, String), 'CompositeSpouseSocialSecurityNo
                                CType(.SpouseOccupationTextBox.Value, String), 'SpouseOccupation
                                CType(.SpouseEmailAddressTextBox.Value, String), 'SpouseEmailAddress
                                .InclSpouseYNAnswerIDComboBox.SelectedValue, 'InclSpouseYNAnswerID
                                .SpouseDeductionIDComboBox.SelectedValue, 'SpouseDeductionID
                                .SpouseForeignIncomeYNAnswerIDComboBox.SelectedValue, 'SpouseForeignIncomeYNAnswerID
                                Nothing, 'TaxReturnStatusID
                                .SpouseLivedWithEndDateDatePicker.Value, 'SpouseLivedWithEndDate
                                .SpouseLivedWithIDComboBox.SelectedValue, 'SpouseLivedWithID
                                .SpouseLivedWithStartDateDatePicker.Value, 'SpouseLivedWithStartDate
                                .IsProformaMaritalStatus.Value, 'IsProformaMaritalStatus
                                Nothing) '@RETURN_VALUE)
                If procResult.Success Then
                    ' The returned id replaces TaxReturnID, so after a new return is saved the
                    ' next refresh of the initialised screen loads the saved row instead of a
                    ' blank form.
                    .TaxReturnID = procResult.ReturnValue
                    IsDirty = False
                Else
                    ' Only errors that are not validation failures are logged, but every failure
                    ' shows UserErrorMessage to the user.
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                End If
                ' Copied after every save, whether it succeeded or failed, so the configuration
                ' always reflects the most recent ProcResult.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
                Return procResult.Success
            End With
        End Function
#End Region
    End Class
End Namespace
