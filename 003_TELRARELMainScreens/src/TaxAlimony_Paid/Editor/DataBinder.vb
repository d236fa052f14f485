' Binds one tax alimony record's editor fields to and from the data layer, with all state shared
' through the configuration's Fields and the SCREENDATA cache. RefreshControls blanks the fields
' on first use, loads the record through LoadScreenData, and then fills each field from the cached
' row when an ID exists, or from the linked tax return when the record is new. Lookup combos are
' refetched on every refresh. Main_PreSave is meant to gate Main_Save, which writes the fields and
' takes back the record ID; Delete removes the record by the current ID.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Silos.TaxAlimony
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxAlimony_Paid.Editor
Public Class DataBinder
    ''' <summary>
    ''' Holds the field values and flags the screen reads; every method here works through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Reset after each completed refresh and each successful save; nothing in this class sets it
    ''' True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    ''' <summary>
    ''' With an ID, throws unless the fetch succeeds and returns exactly one row. With no ID, clears
    ''' the cache so a new record cannot read a previous row's values.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .TaxAlimonyID IsNot Nothing Then
                Dim cache = RENNONOR.DataLayer.TaxAlimony.Get(.TaxAlimonyID, Nothing)
                If Not cache.Success Then Throw New ScreenDataException(cache, False, False)
                If Not cache.IsSingleRow Then Throw New ScreenDataException(cache, True, False)
                SCREENDATA.CacheItem = cache
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

    Public Sub RefreshControls()
        Dim f = _cfg.Fields

        ' Raised before any field changes and lowered in Finally, so a thrown ScreenDataException
        ' still lowers it.
        WFSV.IsSuppressEvents = True
        Try
        ' Runs only on the first refresh: blanks every field, then takes the ID from spawn
        ' parameters. Later refreshes keep the current TaxAlimonyID, such as one assigned by
        ' Main_Save.
        If Not _cfg.IsInitialised Then
            f.ClientID = Nothing
            f.HasProformaData = False
            f.TaxAlimonyID = Nothing
            f.TaxReturnID = Nothing
            f.AgreementDateDatePicker.Value = Nothing
            f.AlimonyAmtTextBox.Value = Nothing
            f.CurrencyIDComboBox.SelectedValue = Nothing
            f.PriorYearAlimonyAmtUSDTextBox.Value = Nothing
            f.SocialSecurityNoTextBox.Value = Nothing
            f.TSJTypeIDComboBox.SelectedValue = Nothing
            f.InclSpouse_IsNo = False
            f.TaxReturnStatusID_IsFinal = False
            f.VersionNo = Nothing
            f.TaxAlimonyID = _cfg.SpawnParameters.TaxAlimonyID
        End If

        LoadScreenData()
        ' Returns before any field is read, and skips the IsDirty reset at the end.
        If _cfg.IsAbortAndClose Then
            WFSV.IsSuppressEvents = False
            Exit Sub
        End If

        ' Each cached read is guarded by the ID because CacheItem is Nothing for a new record.
        If f.TaxAlimonyID IsNot Nothing Then
            f.ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxAlimony.Fields.CLIENTID, True)
        End If

        If f.TaxAlimonyID IsNot Nothing Then
            f.HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxAlimony.Fields.HASPROFORMADATA, True)
        End If


        If f.TaxAlimonyID IsNot Nothing Then f.TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxAlimony.Fields.TAXRETURNID, True)
        ' A new record takes its tax return from spawn parameters, and only on the first refresh.
        ' This must precede the spouse, status and version lookups below, which need TaxReturnID.
        If f.TaxAlimonyID Is Nothing AndAlso Not _cfg.IsInitialised Then f.TaxReturnID = _cfg.SpawnParameters.TaxReturnID
        If f.TaxAlimonyID IsNot Nothing Then f.AgreementDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(TaxAlimony.Fields.AGREEMENTDATE, True)
        If f.TaxAlimonyID IsNot Nothing Then f.AlimonyAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TaxAlimony.Fields.ALIMONYAMT, True)

        ' The currency list is refetched on every refresh. The combo is initialised before
        ' SelectedValue is set, so the stored ID can match a loaded item.
        SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, False, Nothing)
        If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM, False, False)
        f.CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Currency.Fields.CURRENCYID, Common.DAL.Silos.Currency.Fields.CURRENCYCODE)
        If f.TaxAlimonyID IsNot Nothing Then f.CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxAlimony.Fields.CURRENCYID, True)
        If f.TaxAlimonyID IsNot Nothing Then f.PriorYearAlimonyAmtUSDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TaxAlimony.Fields.PRIORYEARALIMONYAMTUSD, True)
        If f.TaxAlimonyID IsNot Nothing Then f.SocialSecurityNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxAlimony.Fields.SOCIALSECURITYNO, True)

        ' Same order as the currency combo: load the list, initialise, then select the stored
        ' value.
        SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(Nothing, True, Nothing)
        If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM, False, False)
        f.TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, TSJType.Fields.TSJTYPEID, TSJType.Fields.TSJTYPENAME)
        If f.TaxAlimonyID IsNot Nothing Then f.TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxAlimony.Fields.TSJTYPEID, True)

        If f.TaxAlimonyID IsNot Nothing Then f.InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxAlimony.Fields.INCLSPOUSE_ISNO, True)
        ' For a new record, the spouse flag, final status and version each come from a separate
        ' TaxReturn_Simple fetch.
        If f.TaxAlimonyID Is Nothing AndAlso f.TaxReturnID IsNot Nothing Then f.InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(f.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)

        If f.TaxAlimonyID IsNot Nothing Then f.TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxAlimony.Fields.TAXRETURNSTATUSID_ISFINAL, True)
        If f.TaxAlimonyID Is Nothing AndAlso f.TaxReturnID IsNot Nothing Then f.TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(f.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)

        If f.TaxAlimonyID IsNot Nothing Then f.VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxAlimony.Fields.VERSIONNO, True)
        If f.TaxAlimonyID Is Nothing AndAlso f.TaxReturnID IsNot Nothing Then f.VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(f.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(TaxReturn_Simple.Fields.VERSIONNO, True)
        Finally
        WFSV.IsSuppressEvents = False
        End Try

        ' Reached only when nothing threw and the screen was not aborting.
        IsDirty = False
    End Sub

    ''' <summary>
    ''' Only the agreement date records an initial value; other fields keep theirs untouched.
    ''' </summary>
    Public Sub SetControlInitialValues()
        With _cfg.Fields
            .AgreementDateDatePicker.InitialValue = .AgreementDateDatePicker.Value
        End With
    End Sub

    ''' <summary>
    ''' Collects every rule failure, shows them joined by line breaks, and returns False if there
    ''' are any. For example, an amount of 5 with MinValue 10 blocks the save, while an empty amount
    ''' passes.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim errors As New List(Of String)
            If .AlimonyAmtTextBox.Value IsNot Nothing AndAlso .AlimonyAmtTextBox.Value < .AlimonyAmtTextBox.MinValue Then errors.Add($"* Alimony Amount is less than the minimum value ({.AlimonyAmtTextBox.MinValue})")
            If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)
            Return errors.Count = 0
        End With
    End Function

    ''' <summary>
    ''' A Nothing TaxAlimonyID is passed for a new record. On success the returned ID is stored, so
    ''' later saves and Delete target that row.
    ''' </summary>
    Public Function Main_Save() As Boolean
        With _cfg.Fields
            Dim result = RENNONOR.DataLayer.TaxAlimony_Paid.Save(.TaxAlimonyID, .TaxReturnID, .TSJTypeIDComboBox.SelectedValue, .CurrencyIDComboBox.SelectedValue, .AlimonyAmtTextBox.Value, .AgreementDateDatePicker.Value, .SocialSecurityNoTextBox.Value, Nothing, Nothing)
            If result.Success Then
                .TaxAlimonyID = result.ReturnValue
                IsDirty = False
            Else
                ' Only non-validation failures are logged, but every failure shows its user
                ' message.
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Copied on both success and failure so the caller can tell a row-version conflict
            ' apart.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation
            Return result.Success
        End With
    End Function

    ''' <summary>
    ''' Returns True on success without changing any field or IsDirty. On failure it logs
    ''' non-validation errors, shows the message and returns False.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim result = RENNONOR.DataLayer.TaxAlimony.Delete(_cfg.Fields.TaxAlimonyID, Nothing, Nothing)
        If result.Success Then
            Return True
        Else
            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
            MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            Return False
        End If
    End Function

End Class
End Namespace
