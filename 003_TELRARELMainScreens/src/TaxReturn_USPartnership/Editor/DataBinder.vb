' Moves data between the data layer and this editor's controls. On first use, RefreshControls
' resets the fields from the spawn parameters. It then loads the tax return row into the shared
' SCREENDATA cache through LoadScreenData, fills both combo boxes from their lookup lists, selects
' the stored values and clears IsDirty. Main_PreSave gates saving, and Main_Save writes both combo
' selections back and keeps the returned TaxReturnID.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Structures
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.PropertyGridItems

Namespace TaxReturn_USPartnership.Editor

  Public Class DataBinder

    Private ReadOnly _cfg As Configuration


    Sub New(ByVal configuration As Configuration)

      Me._IsDirty = False
      _cfg = configuration

      _IsDirty = False
    End Sub

    ''' <summary>
    ''' Fetches the row for the current TaxReturnID into SCREENDATA.CacheItem. A failed call, or a
    ''' result that is not exactly one row, raises ScreenDataException. With no TaxReturnID the
    ''' cache is cleared, so a new return starts empty.
    ''' </summary>
    Private Sub LoadScreenData()

      With _cfg.Fields

        If .TaxReturnID.HasValue Then
          'Can vary depending on screeen function
          Dim result = DataLayer.TaxReturn_USPartnership.Get(.TaxReturnID, Nothing)
          If Not result.Success Then Throw New ScreenDataException(result, False, False)
          If Not result.IsSingleRow Then Throw New ScreenDataException(result, True, False)
          SCREENDATA.CacheItem = result
        Else
          SCREENDATA.CacheItem = Nothing
        End If

      End With

    End Sub


    Private _IsDirty As Boolean
    Public Property IsDirty() As Boolean
      Get
        Return _IsDirty
      End Get
      Set(value As Boolean)
        _IsDirty = value
      End Set
    End Property


    Public Sub RefreshControls()

      With _cfg.Fields

        ' Control values below are changed while the suppression flag is on, and the Finally turns
        ' it off again even when a ScreenDataException escapes.
        WFSV.IsSuppressEvents = True
        Try

        ' perform initialisation, when refresh called for first tim
        If Not _cfg.IsInitialised Then
          ' First refresh only: clear every field and combo selection, then take the record to
          ' edit from the spawn parameters; later refreshes keep the current TaxReturnID.
          .ClientID = Nothing
          .IsNotValidNationality = False
          .TaxReturnID = Nothing
          .TaxReturnStatusID_IsFinal = False
          .VersionNo = Nothing
          .USPartnershipScheduleK1AvailabilityTypeIDComboBox.SelectedValue = Nothing
          .USPartnershipYNAnswerIDComboBox.SelectedValue = Nothing
          .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
        End If

        ' load data for controls
        LoadScreenData()
        ' Stop before filling any control when the configuration says the screen should abort and
        ' close.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' set controls' values from their data sources / databindings
        If .TaxReturnID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_USPartnership.Fields.CLIENTID, True)
        ' These header values, ClientID included, are read from the cached row only when a record
        ' is loaded; for a new return they keep the defaults from the first refresh.
        If .TaxReturnID.HasValue Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_USPartnership.Fields.ISNOTVALIDNATIONALITY, True)
        If .TaxReturnID.HasValue Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxReturn_USPartnership.Fields.TAXRETURNSTATUSID_ISFINAL, True)
        If .TaxReturnID.HasValue Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_USPartnership.Fields.VERSIONNO, True)

        ' Each lookup list is fetched and passed to Initialize with its ID and name columns before
        ' the stored ID is assigned to SelectedValue, so the list is in place when the selection
        ' is made; a failed lookup raises ScreenDataException.
        SCREENDATA.USPartnershipScheduleK1AvailabilityTypeIDComboBox_CACHEITEM = DataLayer.ScheduleK1AvailabilityType.Get(Nothing, Nothing)
        If Not SCREENDATA.USPartnershipScheduleK1AvailabilityTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.USPartnershipScheduleK1AvailabilityTypeIDComboBox_CACHEITEM, False, False)
        .USPartnershipScheduleK1AvailabilityTypeIDComboBox.Initialize(SCREENDATA.USPartnershipScheduleK1AvailabilityTypeIDComboBox_CACHEITEM.Data, Silos.ScheduleK1AvailabilityType.Fields.AVAILABILITYTYPEID, Silos.ScheduleK1AvailabilityType.Fields.AVAILABILITYTYPENAME)
        If .TaxReturnID.HasValue Then .USPartnershipScheduleK1AvailabilityTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_USPartnership.Fields.USPARTNERSHIPSCHEDULEK1AVAILABILITYTYPEID, True)
        SCREENDATA.USPartnershipYNAnswerIDComboBox_CACHEITEM = DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
        If Not SCREENDATA.USPartnershipYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.USPartnershipYNAnswerIDComboBox_CACHEITEM, False, False)
        .USPartnershipYNAnswerIDComboBox.Initialize(SCREENDATA.USPartnershipYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer.Fields.YNANSWERID, Silos.YNAnswer.Fields.YNANSWERNAME)
        If .TaxReturnID.HasValue Then .USPartnershipYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxReturn_USPartnership.Fields.USPARTNERSHIPYNANSWERID, True)

        WFSV.IsSuppressEvents = False
        IsDirty = False
        Finally
          WFSV.IsSuppressEvents = False
        End Try

      End With

    End Sub

    Public Sub SetControlInitialValues()

      With _cfg.Fields

      End With

    End Sub

    ''' <summary>
    ''' Returns True only when preSaveErrors is empty; any messages collected are shown together,
    ''' one per line, in a single message box before False is returned.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields

      End With

      Dim preSaveErrors As New List(Of String)

      If preSaveErrors.Count > 0 Then
        MessageBoxHelper.ShowOK(String.Join(vbCrLf, preSaveErrors), False)
      End If

      Return (preSaveErrors.Count = 0)

    End Function


    Public Function Main_Save() As Boolean

      With _cfg.Fields

        Dim returnValue = DataLayer.TaxReturn_USPartnership.Save(.TaxReturnID, .USPartnershipYNAnswerIDComboBox.SelectedValue, .USPartnershipScheduleK1AvailabilityTypeIDComboBox.SelectedValue, Nothing, Nothing)

        If returnValue.Success Then
          ' mark data as saved, & update data references from save result
          .TaxReturnID = returnValue.ReturnValue
          IsDirty = False

        Else
          ' Errors that are not validation failures are also logged; the user sees the error
          ' message in either case.
          If returnValue.IsNotValidation Then MainForm.LogScreenProcResultError(returnValue)
          MessageBoxHelper.ShowOK(returnValue.UserErrorMessage(Nothing, Nothing), False)
        End If

        _cfg.HasRowVersionValidation = returnValue.HasRowVersionValidation

        Return returnValue.Success

      End With

    End Function

  End Class

End Namespace
