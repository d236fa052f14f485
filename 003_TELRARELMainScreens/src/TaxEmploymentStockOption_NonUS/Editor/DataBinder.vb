' Binds one tax employment stock option record to the editor controls held in the configuration's
' Fields, and writes their values back through the data layer. RefreshControls drives loading: on
' the first run it clears every control and takes the record ID from the spawn parameters,
' LoadScreenData caches that record's row in SCREENDATA.CacheItem, and each control is then filled
' from the cached row and from freshly loaded lookup lists. For a record with no ID, the flags
' come from the selected compensation type and the tax return instead. Main_PreSave checks minimum
' values before Main_Save sends every field, and Delete removes the record by its current ID.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures


Namespace TaxEmploymentStockOption_NonUS.Editor
  Public Class DataBinder

    ''' <summary>
    ''' Shared configuration that every method reads or writes through: Fields holds the controls
    ''' and IDs, and it also carries the spawn parameters and the initialised, abort and row-version
    ''' flags.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


#Region "Properties"

    ''' <summary>
    ''' Within this class it is only ever cleared: by the constructor, at the end of RefreshControls
    ''' and after a successful Main_Save.
    ''' </summary>
    Private _IsDirty As Boolean = False
    Public Property IsDirty As Boolean
      Get
        Return _IsDirty
      End Get
      Set(value As Boolean)
        _IsDirty = value
      End Set
    End Property

#End Region


#Region "Constructor"

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False

    End Sub

#End Region


#Region "Screen Data Requirements"

    ''' <summary>
    ''' Throws ScreenDataException when the fetch fails, or when it does not return exactly one row;
    ''' the second flag is true only in that row-count case. With no ID the cache is cleared, so no
    ''' earlier record's row stays in SCREENDATA.CacheItem.
    ''' </summary>
    Private Sub LoadScreenData()

      With _cfg.Fields

        If .TaxEmploymentStockOptionID IsNot Nothing Then
          Dim cacheItem = RENNONOR.DataLayer.TaxEmploymentStockOption.Get(.TaxEmploymentStockOptionID, Nothing)
          If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False, False)
          If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True, False)
          SCREENDATA.CacheItem = cacheItem

        Else
          SCREENDATA.CacheItem = Nothing

        End If

      End With
    End Sub


    ''' <summary>
    ''' Event suppression is turned on for the whole fill, so control assignments below run while
    ''' IsSuppressEvents is true. It is reset before either return.
    ''' </summary>
    Public Sub RefreshControls()

      With _cfg.Fields

        WFSV.IsSuppressEvents = True

        ' Only on the first run are all controls reset and the ID taken from the spawn parameters.
        ' Later refreshes keep the current ID, so after Main_Save stores a new ID the refresh
        ' reloads the saved row.
        If Not _cfg.IsInitialised Then
          .TaxEmploymentStockOptionID = Nothing
          .TaxReturnID = Nothing
          .CompensationTypeIDComboBox.SelectedValue = Nothing
          .CurrencyIDComboBox.SelectedValue = Nothing
          .ExerciseDateDatePicker.Value = Nothing
          .ExercisePriceTextBox.Value = Nothing
          .GrantDateDatePicker.Value = Nothing
          .GrantPriceTextBox.Value = Nothing
          .NoOfSharesTextBox.Value = Nothing
          .OtherCompensationTypeNameTextBox.Value = Nothing
          .VestDateDatePicker.Value = Nothing
          .IsNotRestrictedStockUnits = False
          .IsOther = False
          .TaxReturnStatusID_IsFinal = False
          .TaxEmployerIDComboBox.SelectedValue = Nothing

          .TaxEmploymentStockOptionID = _cfg.SpawnParameters.TaxEmploymentStockOptionID

        End If
        LoadScreenData()
        ' The early return skips the reset at the end of the method, so event suppression must be
        ' lifted here.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          ' OPTIMISTIC DELETE
          Return
        End If

        If .TaxEmploymentStockOptionID IsNot Nothing Then
          .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.TAXRETURNID, True)
        End If

        ' For a new record, TaxReturnID comes from the spawn parameters only on the first run; a
        ' later refresh of an unsaved record keeps the value it already holds.
        If .TaxEmploymentStockOptionID Is Nothing Then
          If (Not _cfg.IsInitialised) Then
            .TaxReturnID = _cfg.SpawnParameters.TaxReturnID
          End If
        End If

        ' The lookup list is reloaded on every refresh before the stored value is selected, so
        ' SelectedValue is assigned against a list that has just been initialised.
        SCREENDATA.CompensationTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.CompensationType.Get(Nothing, Nothing)
        If Not SCREENDATA.CompensationTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CompensationTypeIDComboBox_CACHEITEM, False, False)
        .CompensationTypeIDComboBox.Initialize(SCREENDATA.CompensationTypeIDComboBox_CACHEITEM.Data, DAL.Silos.CompensationType.Fields.COMPENSATIONTYPEID, DAL.Silos.CompensationType.Fields.COMPENSATIONTYPENAME)

        If .TaxEmploymentStockOptionID IsNot Nothing Then
          .CompensationTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.COMPENSATIONTYPEID, True)
        End If

        SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, False, Nothing)
        If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM, False, False)
        .CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, DAL.Silos.Currency.Fields.CURRENCYID, DAL.Silos.Currency.Fields.CURRENCYCODE)

        If .TaxEmploymentStockOptionID IsNot Nothing Then
          .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.CURRENCYID, True)
        End If

        If .TaxEmploymentStockOptionID IsNot Nothing Then
          .ExerciseDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.EXERCISEDATE, True)
        End If
        If .TaxEmploymentStockOptionID IsNot Nothing Then
          .ExercisePriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.EXERCISEPRICE, True)
        End If
        If .TaxEmploymentStockOptionID IsNot Nothing Then
          .GrantDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.GRANTDATE, True)
        End If
        If .TaxEmploymentStockOptionID IsNot Nothing Then
          .GrantPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.GRANTPRICE, True)
        End If
        If .TaxEmploymentStockOptionID IsNot Nothing Then
          .NoOfSharesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.NOOFSHARES, True)
        End If
        If .TaxEmploymentStockOptionID IsNot Nothing Then
          .OtherCompensationTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.OTHERCOMPENSATIONTYPENAME, True)
        End If
        If .TaxEmploymentStockOptionID IsNot Nothing Then
          .VestDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.VESTDATE, True)
        End If
        If .TaxEmploymentStockOptionID IsNot Nothing Then
          .IsNotRestrictedStockUnits = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.ISNOTRESTRICTEDSTOCKUNITS, True)
        End If
        ' For a new record, the flag is read by a separate lookup of the selected compensation
        ' type. With no type selected it keeps its earlier value, which is False on the first run.
        If .TaxEmploymentStockOptionID Is Nothing Then
          If (.CompensationTypeIDComboBox.SelectedValue IsNot Nothing) Then
            .IsNotRestrictedStockUnits = RENNONOR.DataLayer.CompensationType.Get(.CompensationTypeIDComboBox.SelectedValue, Nothing).GetSingleValue(Of Boolean)(DAL.Silos.CompensationType.Fields.ISNOTRESTRICTEDSTOCKUNITS, True)
          End If
        End If
        ' The trailing asterisk marks Exercise Date as required when the flag is set; for example,
        ' IsNotRestrictedStockUnits = True gives "Exercise Date: *".
        If .IsNotRestrictedStockUnits Then
          .ExerciseDateDatePicker_Label.Caption = "Exercise Date: *"
        Else
          .ExerciseDateDatePicker_Label.Caption = "Exercise Date: "
        End If
        If .TaxEmploymentStockOptionID IsNot Nothing Then
          .IsOther = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.ISOTHER, True)
        End If
        If .TaxEmploymentStockOptionID Is Nothing Then
          If (.CompensationTypeIDComboBox.SelectedValue IsNot Nothing) Then
            .IsOther = RENNONOR.DataLayer.CompensationType.Get(.CompensationTypeIDComboBox.SelectedValue, Nothing).GetSingleValue(Of Boolean)(DAL.Silos.CompensationType.Fields.ISOTHER, True)
          End If
        End If
        If .IsOther Then
          .OtherCompensationTypeNameTextBox_Label.Caption = "Other Description: *"
        Else
          .OtherCompensationTypeNameTextBox_Label.Caption = "Other Description: "
        End If
        If .TaxEmploymentStockOptionID IsNot Nothing Then
          .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.TAXRETURNSTATUSID_ISFINAL, True)
        End If
        ' For a new record, the final-status flag is read from the tax return itself; with no
        ' TaxReturnID it keeps its earlier value.
        If .TaxEmploymentStockOptionID Is Nothing Then
          If (.TaxReturnID IsNot Nothing) Then
            .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
          End If
        End If

        ' The employer list is filtered by TaxReturnID. Without one the combo is not initialised
        ' at all and is only marked DEPENDENCY_NOT_VALID.
        If .TaxReturnID IsNot Nothing Then
          .TaxEmployerIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NO_VALUE_SELECTED
          SCREENDATA.TaxEmployerIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxEmployer_SimpleList.Get(Nothing, .TaxReturnID, Nothing)
          If Not SCREENDATA.TaxEmployerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TaxEmployerIDComboBox_CACHEITEM, False, False)
          .TaxEmployerIDComboBox.Initialize(SCREENDATA.TaxEmployerIDComboBox_CACHEITEM.Data, DAL.Silos.TaxEmployer_SimpleList.Fields.TAXEMPLOYERID, DAL.Silos.TaxEmployer_SimpleList.Fields.EMPLOYERNAME)
        Else
          .TaxEmployerIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DEPENDENCY_NOT_VALID
        End If

        ' The stored employer is selected after the list is built, so it can only match an
        ' employer belonging to the current tax return.
        If .TaxEmploymentStockOptionID IsNot Nothing Then
          .TaxEmployerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.TAXEMPLOYERID, True)
        End If

        WFSV.IsSuppressEvents = False

        IsDirty = False
      End With

    End Sub

    ''' <summary>
    ''' Copies whatever Value the three date pickers hold at the time of the call, so calling it
    ''' after RefreshControls records the loaded dates as their initial values. No other control is
    ''' covered.
    ''' </summary>
    Public Sub SetControlInitialValues()

      With _cfg.Fields

        .ExerciseDateDatePicker.InitialValue = .ExerciseDateDatePicker.Value
        .GrantDateDatePicker.InitialValue = .GrantDateDatePicker.Value
        .VestDateDatePicker.InitialValue = .VestDateDatePicker.Value

      End With

    End Sub


#End Region


#Region "Feature Actions"


    ''' <summary>
    ''' Empty values are skipped, and every failure is collected before a single message is shown
    ''' with one line per error. For example, with MinValue 0 and an exercise price of -5, one line
    ''' names the minimum, and the function returns False. It returns True only when no check fails.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields

        Dim errs As New List(Of String)

        If .ExercisePriceTextBox.Value IsNot Nothing Then
          If .ExercisePriceTextBox.Value < .ExercisePriceTextBox.MinValue Then
            errs.Add($"* Exercise Price is less than the minimum value ({.ExercisePriceTextBox.MinValue})")
          End If
        End If '.ExercisePriceTextBox.Value

        If .GrantPriceTextBox.Value IsNot Nothing Then
          If .GrantPriceTextBox.Value < .GrantPriceTextBox.MinValue Then
            errs.Add($"* Grant Price is less than the minimum value ({.GrantPriceTextBox.MinValue})")
          End If
        End If '.GrantPriceTextBox.Value

        If .NoOfSharesTextBox.Value IsNot Nothing Then
          If .NoOfSharesTextBox.Value < .NoOfSharesTextBox.MinValue Then
            errs.Add($"* No of Shares is less than the minimum value ({.NoOfSharesTextBox.MinValue})")
          End If
        End If '.NoOfSharesTextBox.Value

        If errs.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errs), False)

        Return errs.Count = 0

      End With


    End Function

    ''' <summary>
    ''' A Nothing ID is passed as is alongside every control value, with Nothing in two slots. On
    ''' success the returned value becomes the ID, so the next RefreshControls treats the record as
    ''' existing.
    ''' </summary>
    Public Function Main_Save() As Boolean

      With _cfg.Fields

        Dim pr = RENNONOR.DataLayer.TaxEmploymentStockOption_NonUS.Save(.TaxEmploymentStockOptionID, .TaxEmployerIDComboBox.SelectedValue, .CompensationTypeIDComboBox.SelectedValue, .OtherCompensationTypeNameTextBox.Value, .GrantDateDatePicker.Value, .ExerciseDateDatePicker.Value, .CurrencyIDComboBox.SelectedValue, .GrantPriceTextBox.Value, .ExercisePriceTextBox.Value, Nothing, .NoOfSharesTextBox.Value, .VestDateDatePicker.Value, Nothing)
        If pr.Success Then
          .TaxEmploymentStockOptionID = pr.ReturnValue
          IsDirty = False

        Else
          ' Only errors that are not validation errors are logged; the user sees the message in
          ' both cases.
          If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
          MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)

        End If
        ' Copied whether or not the save succeeded, so the configuration always reflects the last
        ' save attempt.
        _cfg.HasRowVersionValidation = pr.HasRowVersionValidation
        Return pr.Success

      End With

    End Function

    ' On error -> pr.IsNotValidation - Call MainForm.LogScreenProcResultError(pr) and exit
    ' Show messagebox with pr.UserErrorMessage
    Public Function Delete() As Boolean

      With _cfg.Fields
        ' Uses whatever ID Fields holds at the time of the call. Success returns at once without a
        ' message or an IsDirty change; failure follows the same log-and-show path as Main_Save.
        Dim pr = RENNONOR.DataLayer.TaxEmploymentStockOption.Delete(.TaxEmploymentStockOptionID, Nothing, Nothing)
        If pr.Success Then Return True

        If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
        MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
        Return False

      End With

    End Function


#End Region

  End Class

End Namespace
