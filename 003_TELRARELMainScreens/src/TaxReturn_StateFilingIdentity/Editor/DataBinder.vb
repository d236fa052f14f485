' Moves data between a state filing identity screen's fields and the data layer for one tax
' return. RefreshControls decides the TaxReturnID, loads that return's single row through
' LoadScreenData into SCREENDATA.CacheItem, fills the state and identity-type combo boxes from
' lookup lists, then copies the row's values into the fields. Events stay suppressed for the whole
' refresh. SetControlInitialValues records the date pickers' current values as their initial
' values. Main_PreSave reports whether saving may go ahead, and Main_Save writes every field back
' in one Save call and keeps the returned ID.
Namespace TaxReturn_StateFilingIdentity.Editor

  Public Class DataBinder
    ''' <summary>
    ''' Supplies the Fields being bound plus SpawnParameters and the IsInitialised, IsAbortAndClose
    ''' and HasRowVersionValidation flags shared with the rest of the screen.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared on construction, at the end of a completed RefreshControls and after a successful
    ''' save; nothing in this class sets it True.
    ''' </summary>
    Public Property IsDirty As Boolean

    Sub New(ByVal configuration As Configuration)
      IsDirty = False

      _cfg = configuration
      IsDirty = False
    End Sub

    ''' <summary>
    ''' With a TaxReturnID, the fetched result must succeed and hold exactly one row or a
    ''' ScreenDataException is thrown; the two throws differ only in their second argument. Without
    ''' an ID, CacheItem is cleared so nothing stale is read.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If .TaxReturnID IsNot Nothing Then
          Dim tmpCACHEITEM As Common.DAL.Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.Get(.TaxReturnID, Nothing)
          If Not tmpCACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(tmpCACHEITEM, False, False)
          If Not tmpCACHEITEM.IsSingleRow Then Throw New TELRAREL.Common.Structures.ScreenDataException(tmpCACHEITEM, True, False)

          SCREENDATA.CacheItem = tmpCACHEITEM
        Else
          SCREENDATA.CacheItem = Nothing
        End If

      End With

    End Sub

    ''' <summary>
    ''' Rebuilds every field from the data layer; each failed fetch throws out of the method.
    ''' </summary>
    Public Sub RefreshControls()
      With _cfg.Fields
        ' Events are suppressed while values are assigned; the Finally block restores the flag
        ' even when a fetch throws.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
        Try

        ' On first use every field is blanked and TaxReturnID is then taken from the spawn
        ' parameters, so a new screen starts empty and loads the requested return.
        If Not _cfg.IsInitialised Then
          .ClientID = Nothing

          .HasStateFilingIdentity_IsAllSpouse = False
          .HasStateFilingIdentity_IsAllTaxPayer = False
          .IsNotValidNationality = False

          .TaxReturnID = Nothing
          .TaxReturnStatusID_IsFinal = False

          .VersionNo = Nothing

          .IdentityExpiryDateDatePicker.Value = Nothing
          .IdentityIssueDateDatePicker.Value = Nothing

          .IdentityIssuingUSStateIDComboBox.SelectedValue = Nothing
          .IdentityNoTextBox.Value = Nothing

          .IdentityTypeIDComboBox.SelectedValue = Nothing

          .SpouseIdentityExpiryDateDatePicker.Value = Nothing
          .SpouseIdentityIssueDateDatePicker.Value = Nothing

          .SpouseIdentityIssuingUSStateIDComboBox.SelectedValue = Nothing
          .SpouseIdentityNoTextBox.Value = Nothing

          .SpouseIdentityTypeIDComboBox.SelectedValue = Nothing

          .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
        End If


        ' Must run after TaxReturnID is settled, since it decides whether a row is fetched at all.
        LoadScreenData()

        ' Checked after the load; leaving here also skips the IsDirty reset, and the Finally block
        ' clears the suppression flag a second time.
        If _cfg.IsAbortAndClose Then
          RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' Every row read is guarded by TaxReturnID because CacheItem is Nothing without one; for
        ' example, with no ID all fields keep their cleared values.
        If .TaxReturnID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_StateFilingIdentity.Fields.CLIENTID, True)
        If .TaxReturnID IsNot Nothing Then .HasStateFilingIdentity_IsAllSpouse = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_StateFilingIdentity.Fields.HASSTATEFILINGIDENTITY_ISALLSPOUSE, True)
        If .TaxReturnID IsNot Nothing Then .HasStateFilingIdentity_IsAllTaxPayer = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_StateFilingIdentity.Fields.HASSTATEFILINGIDENTITY_ISALLTAXPAYER, True)
        If .TaxReturnID IsNot Nothing Then .IsNotValidNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_StateFilingIdentity.Fields.ISNOTVALIDNATIONALITY, True)
        If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_StateFilingIdentity.Fields.TAXRETURNSTATUSID_ISFINAL, True)

        If .TaxReturnID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_StateFilingIdentity.Fields.VERSIONNO, True)

        If .TaxReturnID IsNot Nothing Then .IdentityExpiryDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.TaxReturn_StateFilingIdentity.Fields.IDENTITYEXPIRYDATE, True)
        If .TaxReturnID IsNot Nothing Then .IdentityIssueDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.TaxReturn_StateFilingIdentity.Fields.IDENTITYISSUEDATE, True)

        ' Lookup lists load whether or not a return exists, so the combo boxes offer choices for
        ' new entry too. Initialize runs before SelectedValue so the stored ID is set against a
        ' filled list.
        SCREENDATA.IdentityIssuingUSStateIDComboBox_CACHEITEM = TELRAREL.Common.Helpers.RENNONOR.DataLayer.USState.Get(Nothing, True, Nothing)
        If Not SCREENDATA.IdentityIssuingUSStateIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.IdentityIssuingUSStateIDComboBox_CACHEITEM, False, False)
        .IdentityIssuingUSStateIDComboBox.Initialize(SCREENDATA.IdentityIssuingUSStateIDComboBox_CACHEITEM.Data, Common.DAL.Silos.USState.Fields.USSTATEID, Common.DAL.Silos.USState.Fields.USSTATENAME)
        If .TaxReturnID IsNot Nothing Then .IdentityIssuingUSStateIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_StateFilingIdentity.Fields.IDENTITYISSUINGUSSTATEID, True)
        If .TaxReturnID IsNot Nothing Then .IdentityNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxReturn_StateFilingIdentity.Fields.IDENTITYNO, True)

        ' Same pattern as the state list: fetch, require success, initialise, then select the
        ' row's identity type.
        SCREENDATA.IdentityTypeIDComboBox_CACHEITEM = TELRAREL.Common.Helpers.RENNONOR.DataLayer.IdentityType.Get(Nothing, Nothing)
        If Not SCREENDATA.IdentityTypeIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.IdentityTypeIDComboBox_CACHEITEM, False, False)
        .IdentityTypeIDComboBox.Initialize(SCREENDATA.IdentityTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.IdentityType.Fields.IDENTITYTYPEID, Common.DAL.Silos.IdentityType.Fields.IDENTITYTYPENAME)
        If .TaxReturnID IsNot Nothing Then .IdentityTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_StateFilingIdentity.Fields.IDENTITYTYPEID, True)

        ' Spouse fields mirror the taxpayer fields, read from their own columns of the same row.
        If .TaxReturnID IsNot Nothing Then .SpouseIdentityExpiryDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.TaxReturn_StateFilingIdentity.Fields.SPOUSEIDENTITYEXPIRYDATE, True)
        If .TaxReturnID IsNot Nothing Then .SpouseIdentityIssueDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.TaxReturn_StateFilingIdentity.Fields.SPOUSEIDENTITYISSUEDATE, True)

        ' The spouse combo fetches its own copy of the state list instead of sharing the
        ' taxpayer's result.
        SCREENDATA.SpouseIdentityIssuingUSStateIDComboBox_CACHEITEM = TELRAREL.Common.Helpers.RENNONOR.DataLayer.USState.Get(Nothing, True, Nothing)
        If Not SCREENDATA.SpouseIdentityIssuingUSStateIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.SpouseIdentityIssuingUSStateIDComboBox_CACHEITEM, False, False)
        .SpouseIdentityIssuingUSStateIDComboBox.Initialize(SCREENDATA.SpouseIdentityIssuingUSStateIDComboBox_CACHEITEM.Data, Common.DAL.Silos.USState.Fields.USSTATEID, Common.DAL.Silos.USState.Fields.USSTATENAME)
        If .TaxReturnID IsNot Nothing Then .SpouseIdentityIssuingUSStateIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_StateFilingIdentity.Fields.SPOUSEIDENTITYISSUINGUSSTATEID, True)
        If .TaxReturnID IsNot Nothing Then .SpouseIdentityNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.TaxReturn_StateFilingIdentity.Fields.SPOUSEIDENTITYNO, True)

        SCREENDATA.SpouseIdentityTypeIDComboBox_CACHEITEM = TELRAREL.Common.Helpers.RENNONOR.DataLayer.IdentityType.Get(Nothing, Nothing)
        If Not SCREENDATA.SpouseIdentityTypeIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.SpouseIdentityTypeIDComboBox_CACHEITEM, False, False)
        .SpouseIdentityTypeIDComboBox.Initialize(SCREENDATA.SpouseIdentityTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.IdentityType.Fields.IDENTITYTYPEID, Common.DAL.Silos.IdentityType.Fields.IDENTITYTYPENAME)
        If .TaxReturnID IsNot Nothing Then .SpouseIdentityTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_StateFilingIdentity.Fields.SPOUSEIDENTITYTYPEID, True)

        Finally
          RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
        End Try
        ' Reached only when the refresh ran to the end.
        IsDirty = False
      End With

    End Sub

    ''' <summary>
    ''' Only the four date pickers get an InitialValue here; text and combo boxes are not touched.
    ''' </summary>
    Public Sub SetControlInitialValues()
      With _cfg.Fields

        .IdentityExpiryDateDatePicker.InitialValue = .IdentityExpiryDateDatePicker.Value
        .IdentityIssueDateDatePicker.InitialValue = .IdentityIssueDateDatePicker.Value

        .SpouseIdentityExpiryDateDatePicker.InitialValue = .SpouseIdentityExpiryDateDatePicker.Value
        .SpouseIdentityIssueDateDatePicker.InitialValue = .SpouseIdentityIssueDateDatePicker.Value

      End With
    End Sub


    ''' <summary>
    ''' Collected errors are joined with CR LF into one message box; the result is True exactly when
    ''' the list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim lstErr As New List(Of String)

        If lstErr.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(Chr(13) + Chr(10), lstErr), False)
        Return lstErr.Count = 0
      End With
    End Function

    Public Function Main_Save() As Boolean
      With _cfg.Fields
        ' Sends all taxpayer and spouse values in one call, with Nothing for the second and final
        ' arguments.
        Dim procRet As Common.DAL.Framework.ProcResult = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.Save(.TaxReturnID, Nothing, .IdentityIssuingUSStateIDComboBox.SelectedValue, .IdentityTypeIDComboBox.SelectedValue, .IdentityNoTextBox.Value, .IdentityIssueDateDatePicker.Value, .IdentityExpiryDateDatePicker.Value, .SpouseIdentityIssuingUSStateIDComboBox.SelectedValue, .SpouseIdentityTypeIDComboBox.SelectedValue, .SpouseIdentityNoTextBox.Value, .SpouseIdentityIssueDateDatePicker.Value, .SpouseIdentityExpiryDateDatePicker.Value, Nothing)
        If procRet.Success Then
          ' TaxReturnID takes the save's ReturnValue, so a following RefreshControls loads the row
          ' by that ID.
          .TaxReturnID = procRet.ReturnValue
          IsDirty = False
        Else
          ' Only failures that are not validation failures are logged; every failure is still
          ' shown to the user.
          If procRet.IsNotValidation Then
            MainForm.LogScreenProcResultError(procRet)
          End If

          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(procRet.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' Copied after both success and failure, so the flag always reflects the latest save
        ' attempt.
        _cfg.HasRowVersionValidation = procRet.HasRowVersionValidation

        Return procRet.Success
      End With
    End Function
  End Class

End Namespace
