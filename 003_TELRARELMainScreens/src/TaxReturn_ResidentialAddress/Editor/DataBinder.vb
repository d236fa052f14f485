' Loads one residential-address row for a tax return into a screen's controls and saves the edited
' values back through the data layer. RefreshControls resets the fields on first use and calls
' LoadScreenData to put the row into SCREENDATA.CacheItem. It then fills the three lookup combo
' boxes and copies each column into its field or control. Main_PreSave checks the values and
' Main_Save writes them; a successful save stores the returned TaxReturnID and clears IsDirty. All
' state is shared through the configuration's Fields and through SCREENDATA, so each method
' depends on what earlier calls left there.
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Namespace TaxReturn_ResidentialAddress.Editor

  Public Class DataBinder

    ''' <summary>
    ''' Holds the screen's fields and controls, which every method here reads or writes.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Set to False at construction, after a full refresh and after a successful save; nothing in
    ''' this class sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    ''' <summary>
    ''' Fetches the row for the current TaxReturnID. It throws ScreenDataException when the call
    ''' fails or does not return exactly one row, and the second flag differs between those two
    ''' cases. With no TaxReturnID the cache item is cleared instead, so later reads must check
    ''' TaxReturnID first.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If .TaxReturnID IsNot Nothing Then
          Dim cacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.Get(.TaxReturnID, Nothing)
          If Not cacheItem.Success Then
            Throw New Structures.ScreenDataException(cacheItem, False, False)
          ElseIf Not cacheItem.IsSingleRow Then
            Throw New Structures.ScreenDataException(cacheItem, True, False)
          End If
          SCREENDATA.CacheItem = cacheItem
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

    Public Sub RefreshControls()

      With _cfg.Fields

        ' Control events stay suppressed while values are set in code. The Finally block clears
        ' the flag again even when a load throws or the method exits early.
        WFSV.IsSuppressEvents = True
        Try

        ' On the first refresh every field and control is blanked, and then TaxReturnID is taken
        ' from the spawn parameters. Later refreshes keep the current TaxReturnID, such as one
        ' stored by Main_Save.
        If Not _cfg.IsInitialised Then
          .ClientID = Nothing
          .IsNotValidNationality = False
          .TaxReturnID = Nothing
          .TaxReturnStatusID_IsFinal = False
          .VersionNo = Nothing
          .ResidenceTypeIDComboBox.SelectedValue = Nothing
          .ResidentialApartmentNoTextBox.Value = Nothing
          .ResidentialCountryIDComboBox.SelectedValue = Nothing
          .ResidentialCountyTextBox.Value = Nothing
          .ResidentialPostCodeTextBox.Value = Nothing
          .ResidentialStreetAddressTextBox.Value = Nothing
          .ResidentialTownTextBox.Value = Nothing
          .ResidentialUSStateIDComboBox.SelectedValue = Nothing
          .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
        End If

        LoadScreenData()

        ' Stops before any control is filled when the configuration asks to abort; the Finally
        ' block still runs.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' Each column read is guarded by TaxReturnID because CacheItem is Nothing when there is no
        ' record, and reading it would fail.
        If .TaxReturnID IsNot Nothing Then
          .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.CLIENTID, True)
        End If
        If .TaxReturnID IsNot Nothing Then
          .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.ISNOTVALIDNATIONALITY, True)
        End If
        If .TaxReturnID IsNot Nothing Then
          .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.TAXRETURNSTATUSID_ISFINAL, True)
        End If
        If .TaxReturnID IsNot Nothing Then
          .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.VERSIONNO, True)
        End If
        ' Each lookup list is loaded and bound before its SelectedValue is set, so the stored id
        ' can match an item in the list. A failed lookup throws in the same way as a failed row
        ' load.
        SCREENDATA.ResidenceTypeIDComboBox_CACHEITEM = Helpers.RENNONOR.DataLayer.ResidenceType.Get(Nothing, Nothing)
        If Not SCREENDATA.ResidenceTypeIDComboBox_CACHEITEM.Success Then
          Throw New Structures.ScreenDataException(SCREENDATA.ResidenceTypeIDComboBox_CACHEITEM, False, False)
        End If
        .ResidenceTypeIDComboBox.Initialize(SCREENDATA.ResidenceTypeIDComboBox_CACHEITEM.Data, DAL.Silos.ResidenceType.Fields.RESIDENCETYPEID, DAL.Silos.ResidenceType.Fields.RESIDENCETYPENAME)
        If .TaxReturnID IsNot Nothing Then
          .ResidenceTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENCETYPEID, True)
        End If
        If .TaxReturnID IsNot Nothing Then
          .ResidentialApartmentNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALAPARTMENTNO, True)
        End If
        SCREENDATA.ResidentialCountryIDComboBox_CACHEITEM = Helpers.RENNONOR.DataLayer.Country.Get(Nothing, False, False, True, Nothing)
        If Not SCREENDATA.ResidentialCountryIDComboBox_CACHEITEM.Success Then
          Throw New Structures.ScreenDataException(SCREENDATA.ResidentialCountryIDComboBox_CACHEITEM, False, False)
        End If
        .ResidentialCountryIDComboBox.Initialize(SCREENDATA.ResidentialCountryIDComboBox_CACHEITEM.Data, DAL.Silos.Country.Fields.COUNTRYID, DAL.Silos.Country.Fields.COUNTRYNAME)
        If .TaxReturnID IsNot Nothing Then
          .ResidentialCountryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALCOUNTRYID, True)
        End If
        If .TaxReturnID IsNot Nothing Then
          .ResidentialCountyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALCOUNTY, True)
        End If
        If .TaxReturnID IsNot Nothing Then
          .ResidentialPostCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALPOSTCODE, True)
        End If
        If .TaxReturnID IsNot Nothing Then
          .ResidentialStreetAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALSTREETADDRESS, True)
        End If
        If .TaxReturnID IsNot Nothing Then
          .ResidentialTownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALTOWN, True)
        End If
        SCREENDATA.ResidentialUSStateIDComboBox_CACHEITEM = Helpers.RENNONOR.DataLayer.USState.Get(Nothing, False, Nothing)
        If Not SCREENDATA.ResidentialUSStateIDComboBox_CACHEITEM.Success Then
          Throw New Structures.ScreenDataException(SCREENDATA.ResidentialUSStateIDComboBox_CACHEITEM, False, False)
        End If
        .ResidentialUSStateIDComboBox.Initialize(SCREENDATA.ResidentialUSStateIDComboBox_CACHEITEM.Data, DAL.Silos.USState.Fields.USSTATEID, DAL.Silos.USState.Fields.USSTATENAME)
        If .TaxReturnID IsNot Nothing Then
          .ResidentialUSStateIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALUSSTATEID, True)
        End If

        WFSV.IsSuppressEvents = False
        ' Clears IsDirty only after every value is in place, so a completed refresh always ends
        ' with IsDirty False.
        Me.IsDirty = False
        Finally
          WFSV.IsSuppressEvents = False
        End Try

      End With
    End Sub

    Public Sub SetControlInitialValues()
      'set control initial values here if needed
    End Sub

    ''' <summary>
    ''' Collects column-level messages into msg and shows them joined by line breaks. It returns
    ''' True only when no message was added.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields

        'Make sure sure all column values valiated here (do not do any screen/database level validation here)
        Dim msg As New List(Of String)

        If msg.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbCrLf, msg), False)
        End If
        Return msg.Count = 0
      End With
    End Function

    ''' <summary>
    ''' Passes the field values by position, with Nothing in two slots. It returns the procedure's
    ''' Success flag.
    ''' </summary>
    Public Function Main_Save() As Boolean

      With _cfg.Fields

        'do not change order ok! Needs to be aligned with the order perameters are defined in the save stored procedure

        Dim procResult = Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.Save(.TaxReturnID, .ResidentialTownTextBox.Value, .ResidentialCountryIDComboBox.SelectedValue, .ResidentialCountyTextBox.Value, .ResidentialUSStateIDComboBox.SelectedValue, .ResidentialPostCodeTextBox.Value, .ResidenceTypeIDComboBox.SelectedValue, Nothing, .ResidentialApartmentNoTextBox.Value, .ResidentialStreetAddressTextBox.Value, Nothing)

        If procResult.Success Then
          ' Keeps the returned value as TaxReturnID, so later refreshes and saves use that id.
          .TaxReturnID = procResult.ReturnValue
          Me.IsDirty = False
        Else
          ' Only failures that are not validation failures are logged, but every failure shows the
          ' user error message.
          If procResult.IsNotValidation Then
            MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_ResidentialAddress\TaxReturn_ResidentialAddress.Editor\DataBinder.vb", NameOf(Main_Save))
          End If
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' Copied whether or not the save succeeded, so the configuration always reflects the
        ' latest save attempt.
        _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

        Return procResult.Success
      End With
    End Function

  End Class

End Namespace
