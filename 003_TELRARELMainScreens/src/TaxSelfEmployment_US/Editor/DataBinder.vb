' Loads one self-employment record into an editor screen's fields, validates and saves them, and
' deletes the record, all through the Fields object held by the shared Configuration.
' RefreshControls is the central path: on first use it clears every control and takes the record
' id from the spawn parameters, then LoadScreenData fetches the row into SCREENDATA.CacheItem, and
' each control is filled from that row when an id exists or from defaults and tax-return lookups
' when it does not. Lookup combo boxes are loaded before their selected values are set, and
' several label captions gain a trailing asterisk from the record's flags. Main_PreSave checks
' minimum values, Main_Save writes the fields back and keeps the returned id, and Delete removes
' the row by id.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main.Screens.TaxSelfEmployment_US.Editor.Fields

Namespace TaxSelfEmployment_US.Editor

  Public Class DataBinder

    ''' <summary>
    ''' Shared screen state: Fields holds the controls and ids, while IsInitialised,
    ''' SpawnParameters, IsAbortAndClose and HasRowVersionValidation are read or set below.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Private _IsDirty As Boolean = False
    ''' <summary>
    ''' Cleared by the constructor, by every complete RefreshControls and by a successful Main_Save;
    ''' nothing in this class sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean
      Get
        Return _IsDirty
      End Get
      Set(value As Boolean)
        _IsDirty = value
      End Set
    End Property

    Public Sub New(configuration As Configuration)
      _cfg = configuration

      IsDirty = False
    End Sub

    ''' <summary>
    ''' Loads the current record into SCREENDATA.CacheItem, or sets it to Nothing when there is no
    ''' id yet, so later reads of the cache are guarded by the same id check.
    ''' </summary>
    Private Sub LoadScreenData()

      With _cfg.Fields

        If .TaxSelfEmploymentID IsNot Nothing Then
          Dim ci = RENNONOR.DataLayer.TaxSelfEmployment.Get(.TaxSelfEmploymentID)
          ' A failed fetch raises ScreenDataException from the result; a fetch that succeeds but
          ' does not return exactly one row raises it with the extra True flag.
          If Not ci.Success Then Throw New ScreenDataException(ci)
          If Not ci.IsSingleRow Then Throw New ScreenDataException(ci, True)
          SCREENDATA.CacheItem = ci
        Else
          SCREENDATA.CacheItem = Nothing
        End If

      End With

    End Sub

    ''' <summary>
    ''' Fills every control for the current record; first-time calls reset controls and defaults,
    ''' while later calls keep unsaved values for a record that has no id yet.
    ''' </summary>
    Public Sub RefreshControls()

      With _cfg.Fields

        ' Kept True for the whole refresh and set back to False on both the early-exit path and
        ' the normal end.
        WFSV.IsSuppressEvents = True

        'Set default control values and clear data if initialising
        If Not _cfg.IsInitialised Then

          'Clear all editable controls
          .AddressID = Nothing
          ' These resets run only before initialisation, so a refresh of an already shown screen
          ' keeps what is in the controls.
          .CurrencyID = Nothing
          .HasNoProformaData = False
          .HasProformaData = False
          .TaxReturnID = Nothing
          .TaxSelfEmploymentID = Nothing
          .BusinessActivityAreaIDComboBox.SelectedValue = Nothing
          .BusinessNameTextBox.Value = Nothing
          .BusinessSqFtTextBox.Value = Nothing
          .ExpenseYNAnswerIDComboBox.SelectedValue = Nothing
          .HomeSqFtTextBox.Value = Nothing
          .IncomeTextBox.Value = Nothing
          .NotesTextBox.Value = Nothing
          .OtherBusinessActivityNameTextBox.Value = Nothing
          .PriorYearIncomeUSDTextBox.Value = Nothing
          .StartDateDatePicker.Value = Nothing
          .TSJTypeIDComboBox.SelectedValue = Nothing
          .UsedHomeYNAnswerIDComboBox.SelectedValue = Nothing

          'Clear all non-editable and virtual controls
          .InclSpouse_IsNo = False
          .IsVersion2OrGreater = False
          .IsVersion3OrLess = False
          .IsVersion4OrGreater = False
          .UsedHome_IsYes = False
          .VersionNo = Nothing
          .BusinessActivityIDComboBox.SelectedValue = Nothing
          .CurrencyCodeTextBox.Value = Nothing
          ' After the clear, the record id is taken from the spawn parameters, so it is Nothing
          ' when the screen is opened for a new record.
          .FullAddressTextBox.Value = Nothing

          'Set default id control values
          .TaxSelfEmploymentID = _cfg.SpawnParameters.TaxSelfEmploymentID

        End If

        ' IsAbortAndClose is checked right after the load; the early exit re-enables events first
        ' so the screen is not left with them suppressed.
        LoadScreenData()
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        'Non-Lookup Control Data Bindings
        If .TaxSelfEmploymentID IsNot Nothing Then .AddressID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxSelfEmployment.Fields.ADDRESSID)
        ' For each value, an existing record reads from the cached row, while a new record on its
        ' first refresh gets a default such as CurrencyID = 1.
        If .TaxSelfEmploymentID IsNot Nothing Then .CurrencyID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxSelfEmployment.Fields.CURRENCYID)
        If .TaxSelfEmploymentID Is Nothing AndAlso Not _cfg.IsInitialised Then .CurrencyID = 1
        If .TaxSelfEmploymentID IsNot Nothing Then .HasNoProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxSelfEmployment.Fields.HASNOPROFORMADATA)
        If .TaxSelfEmploymentID Is Nothing AndAlso Not _cfg.IsInitialised Then .HasNoProformaData = True
        ' The caption marks the start date as required when HasNoProformaData is True, e.g. "Date
        ' Started or Incorporated: *"; a new record defaults it to True, so the asterisk shows.
        If .HasNoProformaData Then
          .StartDateDatePicker_Label.Caption = "Date Started or Incorporated: *"
        Else
          .StartDateDatePicker_Label.Caption = "Date Started or Incorporated: "
        End If
        If .TaxSelfEmploymentID IsNot Nothing Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxSelfEmployment.Fields.HASPROFORMADATA)
        If .TaxSelfEmploymentID Is Nothing AndAlso Not _cfg.IsInitialised Then .HasProformaData = False
        If .TaxSelfEmploymentID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxSelfEmployment.Fields.TAXRETURNID)
        ' A new record inherits its tax return id from the spawn parameters; the version and
        ' spouse flags below are then read from that tax return.
        If .TaxSelfEmploymentID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

        'Lookup Control Data Bindings
        SCREENDATA.BusinessActivityAreaIDComboBox_CACHEITEM = RENNONOR.DataLayer.BusinessActivityArea.Get()
        If Not SCREENDATA.BusinessActivityAreaIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.BusinessActivityAreaIDComboBox_CACHEITEM)
        ' Each lookup combo is loaded from its own fetch before SelectedValue is set, so the
        ' stored id can be matched against the loaded list; a failed fetch throws.
        .BusinessActivityAreaIDComboBox.Initialize(SCREENDATA.BusinessActivityAreaIDComboBox_CACHEITEM.Data, BusinessActivityArea.Fields.BUSINESSACTIVITYAREAID, BusinessActivityArea.Fields.BUSINESSACTIVITYAREANAME)
        If .TaxSelfEmploymentID IsNot Nothing Then .BusinessActivityAreaIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxSelfEmployment.Fields.BUSINESSACTIVITYAREAID)
        If .TaxSelfEmploymentID IsNot Nothing Then .BusinessNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxSelfEmployment.Fields.BUSINESSNAME)
        If .TaxSelfEmploymentID IsNot Nothing Then .BusinessSqFtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxSelfEmployment.Fields.BUSINESSSQFT)
        ' The same YNAnswer query feeds both the expense and used-home combos, each kept in its
        ' own SCREENDATA slot.
        SCREENDATA.ExpenseYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
        If Not SCREENDATA.ExpenseYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ExpenseYNAnswerIDComboBox_CACHEITEM)
        .ExpenseYNAnswerIDComboBox.Initialize(SCREENDATA.ExpenseYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)
        If .TaxSelfEmploymentID IsNot Nothing Then .ExpenseYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxSelfEmployment.Fields.EXPENSEYNANSWERID)
        If .TaxSelfEmploymentID IsNot Nothing Then .HomeSqFtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxSelfEmployment.Fields.HOMESQFT)
        If .TaxSelfEmploymentID IsNot Nothing Then .IncomeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TaxSelfEmployment.Fields.INCOME)
        If .TaxSelfEmploymentID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxSelfEmployment.Fields.NOTES)
        If .TaxSelfEmploymentID IsNot Nothing Then .OtherBusinessActivityNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxSelfEmployment.Fields.OTHERBUSINESSACTIVITYNAME)
        If .TaxSelfEmploymentID IsNot Nothing Then .PriorYearIncomeUSDTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(TaxSelfEmployment.Fields.PRIORYEARINCOMEUSD)
        If .TaxSelfEmploymentID IsNot Nothing Then .StartDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(TaxSelfEmployment.Fields.STARTDATE)
        SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(Nothing, False)
        If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM)
        .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, TSJType.Fields.TSJTYPEID, TSJType.Fields.TSJTYPENAME)
        If .TaxSelfEmploymentID IsNot Nothing Then .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxSelfEmployment.Fields.TSJTYPEID)
        SCREENDATA.UsedHomeYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
        If Not SCREENDATA.UsedHomeYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.UsedHomeYNAnswerIDComboBox_CACHEITEM)
        .UsedHomeYNAnswerIDComboBox.Initialize(SCREENDATA.UsedHomeYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer.Fields.YNANSWERID, YNAnswer.Fields.YNANSWERNAME)
        If .TaxSelfEmploymentID IsNot Nothing Then .UsedHomeYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxSelfEmployment.Fields.USEDHOMEYNANSWERID)
        If .TaxSelfEmploymentID IsNot Nothing Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxSelfEmployment.Fields.INCLSPOUSE_ISNO)
        ' For a new record with a tax return, each flag comes from its own TaxReturn_Simple
        ' lookup; with neither id, the flag keeps its current value.
        If .TaxSelfEmploymentID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.INCLSPOUSE_ISNO)
        If .TaxSelfEmploymentID IsNot Nothing Then .IsVersion2OrGreater = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxSelfEmployment.Fields.ISVERSION2ORGREATER)
        If .TaxSelfEmploymentID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .IsVersion2OrGreater = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.ISVERSION2ORGREATER)
        ' From version 2 the used-home answer is labelled as required.
        If .IsVersion2OrGreater Then
          .UsedHomeYNAnswerIDComboBox_Label.Caption = "Used Home?: *"
        Else
          .UsedHomeYNAnswerIDComboBox_Label.Caption = "Used Home?: "
        End If
        If .TaxSelfEmploymentID IsNot Nothing Then .IsVersion3OrLess = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxSelfEmployment.Fields.ISVERSION3ORLESS)
        If .TaxSelfEmploymentID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .IsVersion3OrLess = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.ISVERSION3ORLESS)
        ' Version 3 or lower marks the legacy free-text business activity as required, while
        ' version 4 or higher marks the two IRS activity combos as required.
        If .IsVersion3OrLess Then
          .OtherBusinessActivityNameTextBox_Label.Caption = "Business Activity (legacy): *"
        Else
          .OtherBusinessActivityNameTextBox_Label.Caption = "Business Activity (legacy): "
        End If
        If .TaxSelfEmploymentID IsNot Nothing Then .IsVersion4OrGreater = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxSelfEmployment.Fields.ISVERSION4ORGREATER)
        If .TaxSelfEmploymentID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .IsVersion4OrGreater = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.ISVERSION4ORGREATER)
        If .IsVersion4OrGreater Then
          .BusinessActivityAreaIDComboBox_Label.Caption = "IRS Business Activity Area: *"
        Else
          .BusinessActivityAreaIDComboBox_Label.Caption = "IRS Business Activity Area: "
        End If
        If .IsVersion4OrGreater Then
          .BusinessActivityIDComboBox_Label.Caption = "IRS Business Activity: *"
        Else
          .BusinessActivityIDComboBox_Label.Caption = "IRS Business Activity: "
        End If

        'Virtual Control Data Bindings
        If .TaxSelfEmploymentID IsNot Nothing Then .UsedHome_IsYes = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxSelfEmployment.Fields.USEDHOME_ISYES)
        ' For a new record, the used-home flag is derived from the chosen answer's ISYES value;
        ' when no answer is selected it keeps its current value.
        If .TaxSelfEmploymentID Is Nothing AndAlso .UsedHomeYNAnswerIDComboBox.SelectedValue IsNot Nothing Then .UsedHome_IsYes = RENNONOR.DataLayer.YNAnswer.Get(False, .UsedHomeYNAnswerIDComboBox.SelectedValue, False).GetSingleValue(Of Boolean)(YNAnswer.Fields.ISYES)
        ' When the business used the home, both square-foot fields get the required marker.
        If .UsedHome_IsYes Then
          .BusinessSqFtTextBox_Label.Caption = "Business Sq Ft: *"
        Else
          .BusinessSqFtTextBox_Label.Caption = "Business Sq Ft: "
        End If
        If .UsedHome_IsYes Then
          .HomeSqFtTextBox_Label.Caption = "Home Sq Ft: *"
        Else
          .HomeSqFtTextBox_Label.Caption = "Home Sq Ft: "
        End If
        If .TaxSelfEmploymentID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxSelfEmployment.Fields.VERSIONNO)
        If .TaxSelfEmploymentID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Integer?)(TaxReturn_Simple.Fields.VERSIONNO)
        ' The activity combo depends on the selected area: with an area it becomes editable and is
        ' loaded with that area's activities; without one it is set to view mode and not reloaded.
        If .BusinessActivityAreaIDComboBox.SelectedValue IsNot Nothing Then
          .BusinessActivityIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.EditMode
          SCREENDATA.BusinessActivityIDComboBox_CACHEITEM = RENNONOR.DataLayer.BusinessActivity.Get(Nothing, .BusinessActivityAreaIDComboBox.SelectedValue)
          If Not SCREENDATA.BusinessActivityIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.BusinessActivityIDComboBox_CACHEITEM)
          .BusinessActivityIDComboBox.Initialize(SCREENDATA.BusinessActivityIDComboBox_CACHEITEM.Data, BusinessActivity.Fields.BUSINESSACTIVITYID, BusinessActivity.Fields.BUSINESSACTIVITYFULLNAME)
        Else
          .BusinessActivityIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ViewMode
        End If
        ' An existing record's stored activity is selected after the list is loaded so it can
        ' match the area-filtered entries.
        If .TaxSelfEmploymentID IsNot Nothing Then .BusinessActivityIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TaxSelfEmployment.Fields.BUSINESSACTIVITYID)
        If .TaxSelfEmploymentID IsNot Nothing Then .CurrencyCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxSelfEmployment.Fields.CURRENCYCODE)
        ' A new record looks up the currency code from CurrencyID, which on first refresh is the
        ' default 1 set above.
        If .TaxSelfEmploymentID Is Nothing AndAlso .CurrencyID IsNot Nothing Then .CurrencyCodeTextBox.Value = RENNONOR.DataLayer.Currency.Get(.CurrencyID, False, False).GetSingleValue(Of String)(Common.DAL.Silos.Currency.Fields.CURRENCYCODE)
        If .TaxSelfEmploymentID IsNot Nothing Then .FullAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxSelfEmployment.Fields.FULLADDRESS)
        ' The full address is read from the cached row for an existing record, or looked up by
        ' AddressID for a new one when an address id is held.
        If .TaxSelfEmploymentID Is Nothing AndAlso .AddressID IsNot Nothing Then .FullAddressTextBox.Value = RENNONOR.DataLayer.Address.Get(.AddressID).GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.FULLADDRESS)

        WFSV.IsSuppressEvents = False
        ' Clearing dirty after the refresh keeps the values just loaded from counting as user
        ' edits.
        IsDirty = False

      End With

    End Sub

    ''' <summary>
    ''' Only the start date gets a baseline for change detection; it captures whatever the picker
    ''' holds when called, so calling after RefreshControls records the loaded date.
    ''' </summary>
    Public Sub SetControlInitialValues()

      With _cfg.Fields

        'Set initial value only for fields that need change detected
        .StartDateDatePicker.InitialValue = .StartDateDatePicker.Value

      End With

    End Sub

    ''' <summary>
    ''' The screen subtitle is the business name text as currently entered.
    ''' </summary>
    Public Function GetScreenSubTitle() As String

      Return CStr(_cfg.Fields.BusinessNameTextBox.Value)

    End Function

    ''' <summary>
    ''' Collects every minimum-value breach into one message and returns True only when there are
    ''' none; empty values are skipped, e.g. Business Sq Ft 0 with a minimum of 1 adds "* Business
    ''' Sq Ft is less than the minimum value (1)".
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields

        Dim sl As New List(Of String)
        If .BusinessSqFtTextBox.Value IsNot Nothing AndAlso .BusinessSqFtTextBox.Value < .BusinessSqFtTextBox.MinValue Then
          sl.Add($"* Business Sq Ft is less than the minimum value ({ .BusinessSqFtTextBox.MinValue})")
        End If
        If .HomeSqFtTextBox.Value IsNot Nothing AndAlso .HomeSqFtTextBox.Value < .HomeSqFtTextBox.MinValue Then
          sl.Add($"* Home Sq Ft is less than the minimum value ({ .HomeSqFtTextBox.MinValue})")
        End If
        If .IncomeTextBox.Value IsNot Nothing AndAlso .IncomeTextBox.Value < .IncomeTextBox.MinValue Then
          sl.Add($"* Income is less than the minimum value ({ .IncomeTextBox.MinValue})")
        End If
        ' All messages are shown together in one box, one per line joined with vbCrLf.
        If sl.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, sl))
        Return sl.Count = 0

      End With

    End Function

    ''' <summary>
    ''' Sends all editable values to the save call; a Nothing id goes through for a new record, and
    ''' the id returned on success replaces it so later saves and refreshes use the stored row.
    ''' </summary>
    Public Function Main_Save() As Boolean

      With _cfg.Fields

        Dim pr = RENNONOR.DataLayer.TaxSelfEmployment_US.Save(.TaxSelfEmploymentID, .TaxReturnID, .TSJTypeIDComboBox.SelectedValue, CStr(.BusinessNameTextBox.Value), .BusinessActivityAreaIDComboBox.SelectedValue, .BusinessActivityIDComboBox.SelectedValue, CStr(.OtherBusinessActivityNameTextBox.Value), .AddressID, .IncomeTextBox.Value, .ExpenseYNAnswerIDComboBox.SelectedValue, .StartDateDatePicker.Value, .UsedHomeYNAnswerIDComboBox.SelectedValue, .BusinessSqFtTextBox.Value, .HomeSqFtTextBox.Value, CStr(.NotesTextBox.Value))
        If pr.Success Then
          .TaxSelfEmploymentID = pr.ReturnValue
          IsDirty = False
        Else
          ' Results flagged as not validation failures are logged; every failure message is shown
          ' to the user.
          If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage())
        End If
        ' The row-version flag is copied on both success and failure so the caller can react to it
        ' either way.
        _cfg.HasRowVersionValidation = pr.HasRowVersionValidation
        Return pr.Success

      End With

    End Function

    ''' <summary>
    ''' Deletes the current record by id and returns whether it succeeded, with the same logging and
    ''' message handling as Main_Save on failure.
    ''' </summary>
    Public Function Delete() As Boolean

      With _cfg.Fields

        Dim pr = RENNONOR.DataLayer.TaxSelfEmployment.Delete(.TaxSelfEmploymentID)
        If pr.Success Then
          Return True
        Else
          If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage())
          Return False
        End If
      End With

    End Function

  End Class

End Namespace
