' Binds an unemployment-benefit editor screen to its data layer. RefreshControls clears the fields
' on first use, loads any existing record into the shared SCREENDATA, fills four lookup combo
' boxes and copies stored values into the controls while control events are suppressed.
' Main_PreSave checks the amount against its minimum, Main_Save writes the fields and keeps the
' returned ID, and Delete removes the record by ID. Save and Delete both show failures in a
' message box and log only non-validation errors. Main_Save does not run the amount check itself,
' so callers need to run Main_PreSave first.
Imports TELRAREL.Common.Extensions
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Screens.TaxUnemploymentBenefit.Editor
Imports TELRAREL.Common.DAL.Silos.TaxUnemploymentBenefit.Fields
Imports TELRAREL.Common.Structures

Namespace TaxUnemploymentBenefit.Editor
Public Class DataBinder
    ''' <summary>
    ''' Shared with the screen; Fields holds both the bound controls and the key IDs read and
    ''' written throughout this class.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Reset to False on construction, after every completed refresh and after a successful save;
    ''' nothing in this class sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    ''' <summary>
    ''' With an ID, the record must come back successfully and as exactly one row, or a
    ''' ScreenDataException is thrown. The second constructor argument marks the wrong-row-count
    ''' case. Without an ID, the cached record is cleared so a new entry does not show a previous
    ''' record's values.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields

            If .TaxUnemploymentBenefitID IsNot Nothing Then

                Dim CacheItem As TELRAREL.Common.DAL.Framework.CacheItem
                CacheItem = RENNONOR.DataLayer.TaxUnemploymentBenefit.Get(.TaxUnemploymentBenefitID, Nothing)
                If Not CacheItem.Success Then
                    Throw New ScreenDataException(CacheItem, False, False)
                ElseIf Not CacheItem.IsSingleRow Then
                    Throw New ScreenDataException(CacheItem, True, False)
                Else
                    SCREENDATA.CacheItem = CacheItem
                End If

            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With
    End Sub

    ''' <summary>
    ''' Each block guarded by "ID IsNot Nothing" reads from SCREENDATA.CacheItem. This relies on
    ''' LoadScreenData having stored a single-row result whenever the ID is set.
    ''' </summary>
    Public Sub RefreshControls()

        With _cfg.Fields

            ' Events stay suppressed while values are pushed into controls, so change handlers do
            ' not fire during binding. They are switched back on at the abort return and at the
            ' normal exit.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            ' Runs only before the screen is initialised: all fields are cleared, then the ID is
            ' taken from the spawn parameters. Later refreshes keep the current ID, so a refresh
            ' after a first save reloads the saved row.
            If Not _cfg.IsInitialised Then

                .ClientID = Nothing
                .TaxReturnID = Nothing

                .TaxUnemploymentBenefitID = Nothing
                .BenefitAmtTextBox.Value = Nothing
                .BenefitTypeIDComboBox.SelectedValue = Nothing
                .CountryIDComboBox.SelectedValue = Nothing
                .CurrencyIDComboBox.SelectedValue = Nothing
                .OtherBenefitTypeNameTextBox.Value = Nothing
                .TSJTypeIDComboBox.SelectedValue = Nothing
                .InclSpouse_IsNo = False
                .TaxReturnStatusID_IsFinal = False

                'Queue Parameters

                .TaxUnemploymentBenefitID = _cfg.SpawnParameters.TaxUnemploymentBenefitID
            End If

            'Initialise Screen Data

            LoadScreenData()

            ' The abort flag is read after loading; binding stops here without touching any
            ' further controls.
            If _cfg.IsAbortAndClose Then
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                Return
            End If

            'Initialise Controls

            'dd Combobox Data

            'dd Current Dataset

            If .TaxUnemploymentBenefitID IsNot Nothing Then
                .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(CLIENTID, True)
            End If

            If .TaxUnemploymentBenefitID IsNot Nothing Then
                .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TAXRETURNID, True)
            End If

            ' On the first refresh of a new entry, the parent tax return comes from the spawn
            ' parameters. On later refreshes without an ID, TaxReturnID keeps whatever value it
            ' already has.
            If .TaxUnemploymentBenefitID Is Nothing AndAlso Not _cfg.IsInitialised Then
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
            End If

            If .TaxUnemploymentBenefitID IsNot Nothing Then
                .BenefitAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(BENEFITAMT, True)
            End If

            'dd ComboBox - BenefitTypeIDComboBox

            SCREENDATA.BenefitTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.BenefitType.Get(Nothing, Nothing)
            ' Lookup lists are fetched again on every refresh, not only the first, and any failure
            ' aborts the refresh.
            If Not SCREENDATA.BenefitTypeIDComboBox_CACHEITEM.Success Then 
                Throw New ScreenDataException(SCREENDATA.BenefitTypeIDComboBox_CACHEITEM, False, False)
            End If
            ' The list is bound with its value and display columns before SelectedValue is set
            ' below, because the selection needs the items to be loaded first.
            .BenefitTypeIDComboBox.Initialize(SCREENDATA.BenefitTypeIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.BenefitType.Fields.BENEFITTYPEID, TELRAREL.Common.DAL.Silos.BenefitType.Fields.BENEFITTYPENAME)

            'dd Current Dataset

            If .TaxUnemploymentBenefitID IsNot Nothing Then
                .BenefitTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(BENEFITTYPEID, True)
            End If

            'dd ComboBox - CountryIDComboBox

            SCREENDATA.CountryIDComboBox_CACHEITEM = RENNONOR.DataLayer.Country.Get(Nothing, False, False, True, Nothing)
            If Not SCREENDATA.CountryIDComboBox_CACHEITEM.Success Then
                Throw New ScreenDataException(SCREENDATA.CountryIDComboBox_CACHEITEM, False, False)
            End If
            .CountryIDComboBox.Initialize(SCREENDATA.CountryIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.Country.Fields.COUNTRYID, TELRAREL.Common.DAL.Silos.Country.Fields.COUNTRYNAME)

            'dd Current Dataset

            If .TaxUnemploymentBenefitID IsNot Nothing Then
                .CountryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(COUNTRYID, True)
            End If

            'dd ComboBox - CurrencyIDComboBox

            SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, False, Nothing)
            If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then 
                Throw New ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM, False, False)
            End If
            .CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.Currency.Fields.CURRENCYID, TELRAREL.Common.DAL.Silos.Currency.Fields.CURRENCYCODE)

            'dd Current Dataset

            If .TaxUnemploymentBenefitID IsNot Nothing Then
                .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(CURRENCYID, True)
            End If

            If .TaxUnemploymentBenefitID IsNot Nothing Then
                .OtherBenefitTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(OTHERBENEFITTYPENAME, True)
            End If

            'dd ComboBox - TSJTypeIDComboBox

            SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(Nothing, True, Nothing)
            If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then 
                Throw New ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM, False, False)
            End If
            .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.TSJType.Fields.TSJTYPEID, TELRAREL.Common.DAL.Silos.TSJType.Fields.TSJTYPENAME)

            'dd Current Dataset

            If .TaxUnemploymentBenefitID IsNot Nothing Then
                .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TSJTYPEID, True)
            End If

            If .TaxUnemploymentBenefitID IsNot Nothing Then
                .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(INCLSPOUSE_ISNO, True)
            End If

            ' A new entry takes this flag from its parent tax return. If TaxReturnID is also
            ' Nothing, the flag keeps its current value, which is False after first-time clearing.
            If .TaxUnemploymentBenefitID Is Nothing Then
                If .TaxReturnID IsNot Nothing Then
                    .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
                End If
            End If

            If .TaxUnemploymentBenefitID IsNot Nothing Then
                .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TAXRETURNSTATUSID_ISFINAL, True)
            End If

            ' Same fallback as for InclSpouse_IsNo; the tax return is fetched a second time here
            ' to read the status flag.
            If .TaxUnemploymentBenefitID Is Nothing Then
                If .TaxReturnID IsNot Nothing Then
                    .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                End If
            End If

            'Exit

            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

            ' A completed refresh counts as an unchanged screen.
            Me.IsDirty = False

        End With

    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    ''' <summary>
    ''' Only a non-empty amount is checked. For example, with MinValue 0 and an amount of -5, the
    ''' message "* Amount is less than the minimum value (0)" is shown and False is returned.
    ''' Messages are joined with line breaks, and True is returned only when the list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields

            Dim _InvalidMessages As New List(Of String)

            If .BenefitAmtTextBox.Value IsNot Nothing Then

                If .BenefitAmtTextBox.Value < .BenefitAmtTextBox.MinValue Then
                    _InvalidMessages.Add(String.Format("* Amount is less than the minimum value ({0})", .BenefitAmtTextBox.MinValue))
                End If

            End If

            If _InvalidMessages.Count > 0 Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, _InvalidMessages), False)
            End If

            Return (_InvalidMessages.Count = 0)

        End With

    End Function
    ''' <summary>
    ''' Method Save
    ''' </summary>
    Public Function Main_Save() As Boolean

        With _cfg.Fields

            Dim result As TELRAREL.Common.DAL.Framework.ProcResult
            ' Arguments are positional and follow the data-layer signature rather than the screen
            ' layout; the two Nothing values fill fixed positions.
            result = RENNONOR.DataLayer.TaxUnemploymentBenefit.Save(.TaxUnemploymentBenefitID,
                               .TaxReturnID,
                               .TSJTypeIDComboBox.SelectedValue,
                               .CountryIDComboBox.SelectedValue,
                               .CurrencyIDComboBox.SelectedValue,
                               .BenefitAmtTextBox.Value,
                               Nothing,
                               .BenefitTypeIDComboBox.SelectedValue,
                               .OtherBenefitTypeNameTextBox.Value,
                               Nothing)

            If result.Success Then
                ' Keeping the returned value as the ID means the next save or refresh targets the
                ' same row, including right after a new entry's first save.
                .TaxUnemploymentBenefitID = result.ReturnValue
                Me.IsDirty = False
            Else
                ' Only errors that are not validation failures are logged; validation messages are
                ' just shown to the user.
                If result.IsNotValidation Then
                    MainForm.LogScreenProcResultError(result)
                End If
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Recorded whether or not the save succeeded, so the screen can react to the
            ' row-version outcome of the last attempt.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation

            Return result.Success

        End With

    End Function

    ''' <summary>
    ''' Uses the current ID and reports errors the same way as Main_Save. On success it changes
    ''' neither the ID nor IsDirty, leaving any follow-up to the caller.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim result As TELRAREL.Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.TaxUnemploymentBenefit.Delete(_cfg.Fields.TaxUnemploymentBenefitID,
                                                                                          Nothing,
                                                                                          Nothing)
        If result.Success Then
            Return True
        Else
            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            Return False
        End If

    End Function

End Class
End Namespace
