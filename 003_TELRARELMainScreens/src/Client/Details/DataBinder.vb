' Loads one client record and its lookup lists into a details screen's hidden fields and controls,
' and writes the edited values back or deletes the record. RefreshControls runs first: on an
' uninitialised configuration it clears every field and control and takes ClientID from the spawn
' parameters. It then calls LoadScreenData to put the client row in SCREENDATA.CacheItem and
' copies that row into the fields, loading each combo box's list before selecting a value.
' Main_PreSave and Main_Save run in that order to persist the controls, and Delete removes the
' client by ID. All methods share state through _cfg.Fields and SCREENDATA, with
' WFSV.IsSuppressEvents held True while controls are filled.
Imports Telerik.WinControls.Data
Imports Telerik.WinControls.UI.Localization
Imports Telerik.WinControls.Primitives
Imports Telerik.WinControls
Imports Telerik.WinControls.UI.Docking
Imports System.ComponentModel
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace Client.Details
Public Class DataBinder

  ''' <summary>
  ''' The only link between refresh, save and delete: every method reads or writes the same Fields
  ''' object and flags through this configuration.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Set to False by the constructor, at the end of each refresh that runs to completion, and by a
  ''' successful save; a refresh that stops at the abort check leaves it as it was.
  ''' </summary>
  Public Property IsDirty As Boolean = False

  Public Sub New(configuration As Configuration)

    MyBase.New()

    Me._cfg = configuration
    IsDirty = False

  End Sub

  ''' <summary>
  ''' With a ClientID, fetches that client and throws ScreenDataException when the call fails
  ''' (second flag False) or the result is not a single row (second flag True). Without one, clears
  ''' CacheItem, so nothing from an earlier load is left behind.
  ''' </summary>
  Private Sub LoadScreenData()

    With _cfg.Fields

      If .ClientID.HasValue Then
        Dim cacheItem = RENNONOR.DataLayer.Client.Get(.ClientID)
        If Not cacheItem.Success Then
          Throw New TELRAREL.Common.Structures.ScreenDataException(cacheItem, False, False)
        End If
        If Not cacheItem.IsSingleRow Then
          Throw New TELRAREL.Common.Structures.ScreenDataException(cacheItem, True, False)
        End If
        SCREENDATA.CacheItem = cacheItem

      Else
        SCREENDATA.CacheItem = Nothing

      End If

    End With


  End Sub
  ''' <summary>
  ''' The order matters here. ClientID is settled first, then the row is loaded, then fields are
  ''' filled. Each combo box gets its list before its selected value, and events are re-enabled
  ''' before the dirty flag is cleared.
  ''' </summary>
  Public Sub RefreshControls()

    With _cfg.Fields

      ' Stops control change handlers from reacting to the values set below; both the abort return
      ' and the normal end set it back to False.
      WFSV.IsSuppressEvents = True

      ' Only while the configuration is not yet initialised: every hidden field and control is
      ' emptied, so a refresh after this keeps any ClientID a save stored and any values the user
      ' typed for a new client.
      If Not _cfg.IsInitialised Then
        .ClientExportStatusID_IsDuplicateSSN = False
        .ClientExportStatusID_IsNotVerified = False
        .ClientID = Nothing
        .ClientName = Nothing
        .HasNameMismatch = False
        .IsNotCCHFailure = False
        .IsReadyToSendToCCH = False
        .IsSentToCCH = False
        .IsTrainingOffice = False
        .IsWebUser = False
        .LastConfirmedTaxReturnID = Nothing
        .PrevEmailAddress = Nothing
        .PrevHasUser = False
        .PrevOfficeID = Nothing
        .TrafficLightID = Nothing
        .AdminUIDComboBox.SelectedValue = Nothing
        .AffiliationIDComboBox.SelectedValue = Nothing
        .BirthDateTextBox.Value = Nothing
        .ClientExportStatusNameTextBox.Value = Nothing
        .ClientRefTextBox.Value = Nothing
        .CompositeEmailAddressTextBox.Value = Nothing
        .CompositeSocialSecurityNoTextBox.Value = Nothing
        .CorrespondenceFullAddressTextBox.Value = Nothing
        .CurrentCountryIDComboBox.SelectedValue = Nothing
        .FirstNameTextBox.Value = Nothing
        .HasTaxReturnReminderCheckBox.IsChecked = False
        .HasTwoFactorCheckBox.IsChecked = False
        .HasUserCheckBox.IsChecked = False
        .IsActiveCheckBox.IsChecked = False
        .LastConfirmedTaxYearTextBox.Value = Nothing
        .LastNameTextBox.Value = Nothing
        .MiddleNameTextBox.Value = Nothing
        .OccupationTextBox.Value = Nothing
        .OfficeIDComboBox.SelectedValue = Nothing
        .PhoneCodeCountryIDComboBox.SelectedValue = Nothing
        .PhoneNoTextBox.Value = Nothing
        .ResidentialFullAddressTextBox.Value = Nothing
        .SalesPersonUIDComboBox.SelectedValue = Nothing
        .SentToCCHTextTextBox.Value = Nothing
        .SpouseEmailAddressTextBox.Value = Nothing
        .TaxContactUIDComboBox.SelectedValue = Nothing
        .CCHResponseTextTextBox.Value = Nothing
        ' Set last, after the reset, from the spawn parameters; when these carry no ClientID the
        ' screen is for a new client and no row is loaded.
        .ClientID = _cfg.SpawnParameters.ClientID
      End If

      ' Must follow the ClientID decision above, because LoadScreenData reads ClientID, and every
      ' GetSingleValue below reads the CacheItem it sets.
      LoadScreenData()

      ' Returns before any control is filled, re-enabling events but not clearing IsDirty.
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Return
      End If

      ' Every row read is guarded by ClientID, because CacheItem is Nothing for a new client;
      ' those fields keep the values from the reset above.
      If .ClientID.HasValue Then
        .ClientExportStatusID_IsDuplicateSSN = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Client.Fields.CLIENTEXPORTSTATUSID_ISDUPLICATESSN)
      End If
      If .ClientID.HasValue Then
        .ClientExportStatusID_IsNotVerified = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Client.Fields.CLIENTEXPORTSTATUSID_ISNOTVERIFIED)
      End If
      If .ClientID.HasValue Then
        .ClientName = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Client.Fields.CLIENTNAME)
      End If
      If .ClientID.HasValue Then
        .HasNameMismatch = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Client.Fields.HASNAMEMISMATCH)
      End If
      If .ClientID.HasValue Then
        .IsNotCCHFailure = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Client.Fields.ISNOTCCHFAILURE)
      End If
      If .ClientID.HasValue Then
        .IsReadyToSendToCCH = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Client.Fields.ISREADYTOSENDTOCCH)
      End If
      If .ClientID.HasValue Then
        .IsSentToCCH = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Client.Fields.ISSENTTOCCH)
      End If
      If .ClientID.HasValue Then
        .IsTrainingOffice = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Client.Fields.ISTRAININGOFFICE)
      End If
      If .ClientID.HasValue Then
        .IsWebUser = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Client.Fields.ISWEBUSER)
      End If
      If .ClientID.HasValue Then
        .LastConfirmedTaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Client.Fields.LASTCONFIRMEDTAXRETURNID)
      End If
      If .ClientID.HasValue Then
        ' PrevEmailAddress, PrevHasUser and PrevOfficeID take the same columns that
        ' CompositeEmailAddressTextBox, HasUserCheckBox and OfficeIDComboBox show, keeping the
        ' loaded values apart from the editable controls.
        .PrevEmailAddress = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Client.Fields.COMPOSITEEMAILADDRESS)
      End If
      If .ClientID.HasValue Then
        .PrevHasUser = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Client.Fields.HASUSER)
      End If
      If .ClientID.HasValue Then
        .PrevOfficeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Client.Fields.OFFICEID)
      End If
      If .ClientID.HasValue Then
        .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Client.Fields.TRAFFICLIGHTID)
      End If
      ' The user list is fetched whether or not a client is loaded; the third argument is True for
      ' a new client and False for an existing one. Any failed lookup throws ScreenDataException
      ' with both flags False, the same as the other lists below.
      SCREENDATA.AdminUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, Not .ClientID.HasValue)
      If Not SCREENDATA.AdminUIDComboBox_CACHEITEM.Success Then
        Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.AdminUIDComboBox_CACHEITEM, False, False)
      End If
      ' The list is bound with DBUSERID as value and DISPLAYNAME as text before SelectedValue is
      ' taken from the row's ADMINUID.
      .AdminUIDComboBox.Initialize(SCREENDATA.AdminUIDComboBox_CACHEITEM.Data, DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
      If .ClientID.HasValue Then
        .AdminUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Client.Fields.ADMINUID)
      End If

      ' Takes the same new-client flag as the user list: True when ClientID has no value.
      SCREENDATA.AffiliationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Affiliation.Get(Not .ClientID.HasValue)
      If Not SCREENDATA.AffiliationIDComboBox_CACHEITEM.Success Then
        Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.AffiliationIDComboBox_CACHEITEM, False, False)
      End If
      .AffiliationIDComboBox.Initialize(SCREENDATA.AffiliationIDComboBox_CACHEITEM.Data, DAL.Silos.Affiliation.Fields.AFFILIATIONID, DAL.Silos.Affiliation.Fields.AFFILIATIONNAME)
      If .ClientID.HasValue Then
        .AffiliationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Client.Fields.AFFILIATIONID)
      End If
      If .ClientID.HasValue Then
        .BirthDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.Client.Fields.BIRTHDATE)
      End If
      If .ClientID.HasValue Then
        .ClientExportStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Client.Fields.CLIENTEXPORTSTATUSNAME)
      End If
      If .ClientID.HasValue Then
        .ClientRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Client.Fields.CLIENTREF)
      End If
      If .ClientID.HasValue Then
        .CompositeEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Client.Fields.COMPOSITEEMAILADDRESS)
      End If
      If .ClientID.HasValue Then
        .CompositeSocialSecurityNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Client.Fields.COMPOSITESOCIALSECURITYNO)
      End If
      If .ClientID.HasValue Then
        .CorrespondenceFullAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Client.Fields.CORRESPONDENCEFULLADDRESS)
      End If
      ' The country list uses fixed arguments, so it is the same for new and existing clients.
      SCREENDATA.CurrentCountryIDComboBox_CACHEITEM = RENNONOR.DataLayer.Country.Get(Nothing, False, False, True, Nothing)
      If Not SCREENDATA.CurrentCountryIDComboBox_CACHEITEM.Success Then
        Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.CurrentCountryIDComboBox_CACHEITEM, False, False)
      End If
      .CurrentCountryIDComboBox.Initialize(SCREENDATA.CurrentCountryIDComboBox_CACHEITEM.Data, DAL.Silos.Country.Fields.COUNTRYID, DAL.Silos.Country.Fields.COUNTRYNAME)
      If .ClientID.HasValue Then
        .CurrentCountryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Client.Fields.CURRENTCOUNTRYID)
      End If
      If .ClientID.HasValue Then
        .FirstNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Client.Fields.FIRSTNAME)
      End If
      If .ClientID.HasValue Then
        .HasTaxReturnReminderCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Client.Fields.HASTAXRETURNREMINDER)
      End If
      ' First-refresh defaults for a new client: reminder on, two-factor off, user off, active on.
      ' An existing client gets the row's values instead. A later refresh of an unsaved new client
      ' hits neither branch, so the box keeps what the user chose.
      If Not .ClientID.HasValue AndAlso Not _cfg.IsInitialised Then
        .HasTaxReturnReminderCheckBox.IsChecked = True
      End If
      If .ClientID.HasValue Then
        .HasTwoFactorCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Client.Fields.HASTWOFACTOR)
      End If
      If Not .ClientID.HasValue AndAlso Not _cfg.IsInitialised Then
        .HasTwoFactorCheckBox.IsChecked = False
      End If
      If .ClientID.HasValue Then
        .HasUserCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Client.Fields.HASUSER)
      End If
      If Not .ClientID.HasValue AndAlso Not _cfg.IsInitialised Then
        .HasUserCheckBox.IsChecked = False
      End If
      If .ClientID.HasValue Then
        .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.Client.Fields.ISACTIVE)
      End If
      If Not .ClientID.HasValue AndAlso Not _cfg.IsInitialised Then
        .IsActiveCheckBox.IsChecked = True
      End If
      If .ClientID.HasValue Then
        .LastConfirmedTaxYearTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Client.Fields.LASTCONFIRMEDTAXYEAR)
      End If
      If .ClientID.HasValue Then
        .LastNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Client.Fields.LASTNAME)
      End If
      If .ClientID.HasValue Then
        .MiddleNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Client.Fields.MIDDLENAME)
      End If
      If .ClientID.HasValue Then
        .OccupationTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Client.Fields.OCCUPATION)
      End If
      ' Office and phone-code lists are fetched with fixed arguments, unlike the user lists, which
      ' depend on ClientID.
      SCREENDATA.OfficeIDComboBox_CACHEITEM = RENNONOR.DataLayer.Office_SimpleList.Get(Nothing)
      If Not SCREENDATA.OfficeIDComboBox_CACHEITEM.Success Then
        Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.OfficeIDComboBox_CACHEITEM, False, False)
      End If
      .OfficeIDComboBox.Initialize(SCREENDATA.OfficeIDComboBox_CACHEITEM.Data, DAL.Silos.Office_SimpleList.Fields.OFFICEID, DAL.Silos.Office_SimpleList.Fields.OFFICENAME)
      If .ClientID.HasValue Then
        .OfficeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Client.Fields.OFFICEID)
      End If
      SCREENDATA.PhoneCodeCountryIDComboBox_CACHEITEM = RENNONOR.DataLayer.Country_PhoneCode.Get(Nothing, Nothing)
      If Not SCREENDATA.PhoneCodeCountryIDComboBox_CACHEITEM.Success Then
        Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.PhoneCodeCountryIDComboBox_CACHEITEM, False, False)
      End If
      ' The value is COUNTRYID and the text is DISPLAYPHONECODE, so the selection from the row's
      ' PHONECODECOUNTRYID is a country ID.
      .PhoneCodeCountryIDComboBox.Initialize(SCREENDATA.PhoneCodeCountryIDComboBox_CACHEITEM.Data, DAL.Silos.Country_PhoneCode.Fields.COUNTRYID, DAL.Silos.Country_PhoneCode.Fields.DISPLAYPHONECODE)
      If .ClientID.HasValue Then
        .PhoneCodeCountryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Client.Fields.PHONECODECOUNTRYID)
      End If
      If .ClientID.HasValue Then
        .PhoneNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Client.Fields.PHONENO)
      End If
      If .ClientID.HasValue Then
        .ResidentialFullAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Client.Fields.RESIDENTIALFULLADDRESS)
      End If
      ' The same user list call as for AdminUIDComboBox is made again and kept in its own
      ' SCREENDATA slot, so each of the three user combo boxes owns its data.
      SCREENDATA.SalesPersonUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, Not .ClientID.HasValue)
      If Not SCREENDATA.SalesPersonUIDComboBox_CACHEITEM.Success Then
        Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.SalesPersonUIDComboBox_CACHEITEM, False, False)
      End If
      .SalesPersonUIDComboBox.Initialize(SCREENDATA.SalesPersonUIDComboBox_CACHEITEM.Data, DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
      If .ClientID.HasValue Then
        .SalesPersonUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Client.Fields.SALESPERSONUID)
      End If
      If .ClientID.HasValue Then
        .SentToCCHTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Client.Fields.SENTTOCCHTEXT)
      End If
      If .ClientID.HasValue Then
        .SpouseEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Client.Fields.SPOUSEEMAILADDRESS)
      End If
      SCREENDATA.TaxContactUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, Not .ClientID.HasValue)
      If Not SCREENDATA.TaxContactUIDComboBox_CACHEITEM.Success Then
        Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.TaxContactUIDComboBox_CACHEITEM, False, False)
      End If
      .TaxContactUIDComboBox.Initialize(SCREENDATA.TaxContactUIDComboBox_CACHEITEM.Data, DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
      If .ClientID.HasValue Then
        .TaxContactUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Client.Fields.TAXCONTACTUID)
      End If
      If .ClientID.HasValue Then
        .CCHResponseTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.Client.Fields.CCHRESPONSETEXT)
      End If

      ' Events come back on before IsDirty is cleared, so the whole fill above counts as a clean,
      ' loaded state.
      WFSV.IsSuppressEvents = False
      IsDirty = False

    End With

  End Sub
  Public Sub SetControlInitialValues()

  End Sub
  ''' <summary>
  ''' Returns ClientName from the loaded row. It is Nothing for a new client, and a save does not
  ''' change it until a later refresh reads the row again.
  ''' </summary>
  Public Function GetScreenSubTitle() As String

    With _cfg.Fields

      Return .ClientName

    End With

  End Function
  ''' <summary>
  ''' Gathers validation messages, shows them in one OK box joined by CRLF, and returns True only
  ''' when the list is empty, so Main_Save should follow only on True.
  ''' </summary>
  Public Function Main_PreSave() As Boolean

    With _cfg.Fields

      Dim validationMessages = New List(Of String)

      If validationMessages.Count > 0 Then
        MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationMessages), False)
      End If

      Return (validationMessages.Count = 0)

    End With

  End Function
  ''' <summary>
  ''' Passes the control values to Client.Save in a fixed order. A ClientID of Nothing reaches the
  ''' data layer for a new client, and the returned ID is then kept as described below.
  ''' </summary>
  Public Function Main_Save() As Boolean

    Dim result As DAL.Framework.ProcResult

    With _cfg.Fields

      ' Each argument's position must match the data layer's parameter order; swapping two combo
      ' box values of the same type would compile and save them into each other's columns.
      result = RENNONOR.DataLayer.Client.Save(.AdminUIDComboBox.SelectedValue, .AffiliationIDComboBox.SelectedValue, .ClientID, .ClientRefTextBox.Value, .CurrentCountryIDComboBox.SelectedValue, .FirstNameTextBox.Value, .IsActiveCheckBox.IsChecked, .LastNameTextBox.Value, .MiddleNameTextBox.Value, .OfficeIDComboBox.SelectedValue, .PhoneNoTextBox.Value, .SalesPersonUIDComboBox.SelectedValue, .TaxContactUIDComboBox.SelectedValue, .HasUserCheckBox.IsChecked, Nothing, .PhoneCodeCountryIDComboBox.SelectedValue, .HasTaxReturnReminderCheckBox.IsChecked, .CompositeEmailAddressTextBox.Value, .CompositeSocialSecurityNoTextBox.Value, .HasTwoFactorCheckBox.IsChecked)

      If result.Success Then

        ' A successful save returns the client's ID. Storing it turns a new client into an
        ' existing one, so the next refresh loads it from the database; the spawn parameters name
        ' it too, so Add Client opens an empty screen beside it and not this one.
        .ClientID = result.ReturnValue
        _cfg.SpawnParameters.ClientID = .ClientID
        IsDirty = False

      ElseIf result.IsNotValidation Then
        MainForm.LogScreenProcResultError(result)
        MessageBoxHelper.ShowOK(result.UserErrorMessage, False)

      Else
        MessageBoxHelper.ShowOK(result.UserErrorMessage, False)

      End If

      ' Copied on every outcome, success or failure, so the configuration always reflects the
      ' latest save attempt.
      _cfg.HasRowVersionValidation = result.HasRowVersionValidation

      Return result.Success

    End With

  End Function


  ''' <summary>
  ''' Deletes the client whose ID is in the fields. Success returns True with no message. Any
  ''' failure shows the user error message and returns False, and is logged first when it is not a
  ''' validation failure.
  ''' </summary>
  Public Function Delete() As Boolean

    With _cfg

      Dim result = RENNONOR.DataLayer.Client.Delete(.Fields.ClientID)

      If result.Success Then
        Return True
      ElseIf result.IsNotValidation Then
        MainForm.LogScreenProcResultError(result)
      End If

      MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
      Return False

    End With

  End Function


End Class
End Namespace
