' Moves data between the Nationality editor's controls in _cfg.Fields and the
' TaxReturn_Nationality data layer. RefreshControls clears the controls when the screen is not yet
' initialised. It then loads the record into SCREENDATA.CacheItem through LoadScreenData and fills
' each lookup combo before selecting its stored value, with WFSV.IsSuppressEvents raised for the
' whole load. SetControlInitialValues records the loaded dates as a baseline, and saving runs
' Main_PreSave for validation and Main_Save for the write. IsDirty, _cfg and SCREENDATA are the
' state shared across these calls.
Option Strict On
Option Explicit On
Option Compare Binary

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_Nationality.Editor
Public Class DataBinder

#Region " Properties "

    ''' <summary>
    ''' Supplies the bound controls and the flags this class reads or writes: IsInitialised,
    ''' IsAbortAndClose, SpawnParameters and HasRowVersionValidation.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared at the end of every full refresh and after each successful save; nothing in this
    ''' class sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#End Region

#Region " Constructors "

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False ' NOTE: Required as the formload event will cause the screen to become dirty.
    End Sub

#End Region

#Region " Load & Refresh Controls "

    ''' <summary>
    ''' Loads the record only when TaxReturnID has a value. A failed fetch throws
    ''' ScreenDataException(item, False, False), and a result that is not exactly one row throws
    ''' ScreenDataException(item, True, False). With no ID, CacheItem is set to Nothing, which is
    ''' why every later read in RefreshControls is guarded by the same TaxReturnID check.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields
            If .TaxReturnID IsNot Nothing Then
                Dim LoadedItem As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_Nationality.Get(.TaxReturnID, Nothing)
                If Not LoadedItem.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(LoadedItem, False, False)
                If Not LoadedItem.IsSingleRow Then Throw New TELRAREL.Common.Structures.ScreenDataException(LoadedItem, True, False)
                SCREENDATA.CacheItem = LoadedItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With

    End Sub

    Public Sub RefreshControls()

        With _cfg.Fields

            ' Events stay suppressed until the end of the method or the abort return. Any
            ' ScreenDataException thrown in between leaves the flag set, so callers that catch it
            ' must account for that.
            WFSV.IsSuppressEvents = True

            ' Reset controls to original values (clean)
            If Not _cfg.IsInitialised Then
                ' This reset runs only before initialisation. Once initialised, TaxReturnID keeps
                ' its current value, such as the ID stored by Main_Save, so a later refresh
                ' reloads that record instead of the spawn parameter.
                .IsProformaNationality = False
                .TaxReturnID = Nothing
                .TaxReturnStatusID_IsFinal = False
                .VersionNo = Nothing
                .ExpatriatedYNAnswerIDComboBox.SelectedValue = Nothing
                .GreenCardYNAnswerIDComboBox.SelectedValue = Nothing
                ' The cast is needed under Option Strict to reach the RalnoRo picker's Value,
                ' which here is set to Nothing to blank the date.
                CType(.LivedUSEndDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
                CType(.LivedUSStartDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
                .LivedUSYNAnswerIDComboBox.SelectedValue = Nothing
                .NationalityCountry1IDComboBox.SelectedValue = Nothing
                .NationalityCountry2IDComboBox.SelectedValue = Nothing
                .NationalityCountry3IDComboBox.SelectedValue = Nothing
                .NationalityTypeIDComboBox.SelectedValue = Nothing
                .UserDependentYNAnswerIDComboBox.SelectedValue = Nothing
                .USIncomeYNAnswerIDComboBox.SelectedValue = Nothing
                .VisaTypeIDComboBox.SelectedValue = Nothing
                .VisaTypeTextTextBox.Value = Nothing

                ' Load data coming in from the Spawner form.
                .TaxReturnID = _cfg.SpawnParameters.TaxReturnID

            End If

            ' Load all current data in screen's database record(s).
            LoadScreenData()

            ' Abort if we can't load the create form (e.g. negative button or no data)
            If _cfg.IsAbortAndClose Then
                ' This abort path must restore event handling itself, because the normal reset at
                ' the end of the method is skipped. IsDirty is not cleared on this path.
                WFSV.IsSuppressEvents = False
                Return
            End If

            ' Populate LOOKUP DATA for comboBoxes BEFORE setting its selected value.
            If .TaxReturnID IsNot Nothing Then .IsProformaNationality = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Nationality.Fields.ISPROFORMANATIONALITY, True)
            If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Nationality.Fields.TAXRETURNSTATUSID_ISFINAL, True)
            If .TaxReturnID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Nationality.Fields.VERSIONNO, True)
            ' Each Yes/No combo makes its own identical YNAnswer.Get call and keeps the result in
            ' its own SCREENDATA slot. Four Yes/No lists are therefore fetched, and any failure
            ' throws before that combo is initialised.
            SCREENDATA.ExpatriatedYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.ExpatriatedYNAnswerIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.ExpatriatedYNAnswerIDComboBox_CACHEITEM, False, False)
            .ExpatriatedYNAnswerIDComboBox.Initialize(SCREENDATA.ExpatriatedYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then .ExpatriatedYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Nationality.Fields.EXPATRIATEDYNANSWERID, True)
            SCREENDATA.GreenCardYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.GreenCardYNAnswerIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.GreenCardYNAnswerIDComboBox_CACHEITEM, False, False)
            .GreenCardYNAnswerIDComboBox.Initialize(SCREENDATA.GreenCardYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then .GreenCardYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Nationality.Fields.GREENCARDYNANSWERID, True)
            ' End date is read before start date; both go through the same picker cast as the
            ' reset block, and a null column leaves the picker empty.
            If .TaxReturnID IsNot Nothing Then CType(.LivedUSEndDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(TELRAREL.Common.DAL.Silos.TaxReturn_Nationality.Fields.LIVEDUSENDDATE, True)
            If .TaxReturnID IsNot Nothing Then CType(.LivedUSStartDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(TELRAREL.Common.DAL.Silos.TaxReturn_Nationality.Fields.LIVEDUSSTARTDATE, True)
            SCREENDATA.LivedUSYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.LivedUSYNAnswerIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.LivedUSYNAnswerIDComboBox_CACHEITEM, False, False)
            .LivedUSYNAnswerIDComboBox.Initialize(SCREENDATA.LivedUSYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then .LivedUSYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Nationality.Fields.LIVEDUSYNANSWERID, True)
            ' The three nationality combos each run the same Country.Get call, so each holds its
            ' own copy of the country list rather than sharing one data source.
            SCREENDATA.NationalityCountry1IDComboBox_CACHEITEM = RENNONOR.DataLayer.Country.Get(Nothing, True, False, True, Nothing)
            If Not SCREENDATA.NationalityCountry1IDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.NationalityCountry1IDComboBox_CACHEITEM, False, False)
            .NationalityCountry1IDComboBox.Initialize(SCREENDATA.NationalityCountry1IDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.Country.Fields.COUNTRYID, TELRAREL.Common.DAL.Silos.Country.Fields.COUNTRYNAME)
            If .TaxReturnID IsNot Nothing Then .NationalityCountry1IDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Nationality.Fields.NATIONALITYCOUNTRY1ID, True)
            SCREENDATA.NationalityCountry2IDComboBox_CACHEITEM = RENNONOR.DataLayer.Country.Get(Nothing, True, False, True, Nothing)
            If Not SCREENDATA.NationalityCountry2IDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.NationalityCountry2IDComboBox_CACHEITEM, False, False)
            .NationalityCountry2IDComboBox.Initialize(SCREENDATA.NationalityCountry2IDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.Country.Fields.COUNTRYID, TELRAREL.Common.DAL.Silos.Country.Fields.COUNTRYNAME)
            If .TaxReturnID IsNot Nothing Then .NationalityCountry2IDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Nationality.Fields.NATIONALITYCOUNTRY2ID, True)
            SCREENDATA.NationalityCountry3IDComboBox_CACHEITEM = RENNONOR.DataLayer.Country.Get(Nothing, True, False, True, Nothing)
            If Not SCREENDATA.NationalityCountry3IDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.NationalityCountry3IDComboBox_CACHEITEM, False, False)
            .NationalityCountry3IDComboBox.Initialize(SCREENDATA.NationalityCountry3IDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.Country.Fields.COUNTRYID, TELRAREL.Common.DAL.Silos.Country.Fields.COUNTRYNAME)
            If .TaxReturnID IsNot Nothing Then .NationalityCountry3IDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Nationality.Fields.NATIONALITYCOUNTRY3ID, True)
            ' NationalityType and VisaType use their own lookups, bound on their own ID and name
            ' columns rather than the YNAnswer ones.
            SCREENDATA.NationalityTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.NationalityType.Get(Nothing, Nothing)
            If Not SCREENDATA.NationalityTypeIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.NationalityTypeIDComboBox_CACHEITEM, False, False)
            .NationalityTypeIDComboBox.Initialize(SCREENDATA.NationalityTypeIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.NationalityType.Fields.NATIONALITYTYPEID, TELRAREL.Common.DAL.Silos.NationalityType.Fields.NATIONALITYTYPENAME)
            If .TaxReturnID IsNot Nothing Then .NationalityTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Nationality.Fields.NATIONALITYTYPEID, True)
            SCREENDATA.UserDependentYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.UserDependentYNAnswerIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.UserDependentYNAnswerIDComboBox_CACHEITEM, False, False)
            .UserDependentYNAnswerIDComboBox.Initialize(SCREENDATA.UserDependentYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then .UserDependentYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Nationality.Fields.USERDEPENDENTYNANSWERID, True)
            SCREENDATA.USIncomeYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True, Nothing)
            If Not SCREENDATA.USIncomeYNAnswerIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.USIncomeYNAnswerIDComboBox_CACHEITEM, False, False)
            .USIncomeYNAnswerIDComboBox.Initialize(SCREENDATA.USIncomeYNAnswerIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERID, TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME)
            If .TaxReturnID IsNot Nothing Then .USIncomeYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Nationality.Fields.USINCOMEYNANSWERID, True)
            SCREENDATA.VisaTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.VisaType.Get(Nothing, Nothing)
            If Not SCREENDATA.VisaTypeIDComboBox_CACHEITEM.Success Then Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.VisaTypeIDComboBox_CACHEITEM, False, False)
            .VisaTypeIDComboBox.Initialize(SCREENDATA.VisaTypeIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.VisaType.Fields.VISATYPEID, TELRAREL.Common.DAL.Silos.VisaType.Fields.VISATYPENAME)
            If .TaxReturnID IsNot Nothing Then .VisaTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Nationality.Fields.VISATYPEID, True)
            ' VisaTypeText is a free-text value read as String, unlike the integer IDs the combos
            ' select.
            If .TaxReturnID IsNot Nothing Then .VisaTypeTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.TaxReturn_Nationality.Fields.VISATYPETEXT, True)

            ' Events are re-enabled before IsDirty is cleared, so the values written during the
            ' load never count as user edits.
            WFSV.IsSuppressEvents = False
            IsDirty = False

        End With

    End Sub

    ''' <summary>
    ''' Copies each date picker's current Value into InitialValue. This only gives a meaningful
    ''' baseline after RefreshControls has filled the pickers; called earlier, the baseline would be
    ''' blank or stale. The combos and the text box are not touched here.
    ''' </summary>
    Public Sub SetControlInitialValues()

        With _cfg.Fields

            ' Set initial values.
            CType(.LivedUSEndDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).InitialValue = CType(.LivedUSEndDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value
            CType(.LivedUSStartDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).InitialValue = CType(.LivedUSStartDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value

        End With

    End Sub

#End Region

#Region " Save To Database "

    ''' <summary>
    ''' Returns True only when ErrorList ends empty. Any entries are joined with CRLF and shown
    ''' together in a single OK message box before False is returned.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        ' PreSave the database record.

        With _cfg.Fields
            Dim ErrorList As New List(Of String)

            ' Return errors/warnings (use Nothing if valid).
            If ErrorList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, ErrorList), False)

            ' Return True if valid data record.
            Return (ErrorList.Count = 0)
        End With

    End Function


    ''' <summary>
    ''' Sends every control value in one positional call and returns the ProcResult's success. On
    ''' failure the user sees the error message and TaxReturnID is left unchanged.
    ''' </summary>
    Public Function Main_Save() As Boolean

        ' Save the database record.

        With _cfg.Fields
            Dim ProcResult As TELRAREL.Common.DAL.Framework.ProcResult

            ' Save the database record.
            ProcResult = RENNONOR.DataLayer.TaxReturn_Nationality.Save(.TaxReturnID, .NationalityTypeIDComboBox.SelectedValue, .NationalityCountry1IDComboBox.SelectedValue, .NationalityCountry2IDComboBox.SelectedValue, .NationalityCountry3IDComboBox.SelectedValue, .GreenCardYNAnswerIDComboBox.SelectedValue, .LivedUSYNAnswerIDComboBox.SelectedValue, CType(.LivedUSStartDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value, CType(.LivedUSEndDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).Value, .USIncomeYNAnswerIDComboBox.SelectedValue, .VisaTypeIDComboBox.SelectedValue, CStr(.VisaTypeTextTextBox.Value), .ExpatriatedYNAnswerIDComboBox.SelectedValue, .UserDependentYNAnswerIDComboBox.SelectedValue, Nothing, .IsProformaNationality.Value, Nothing)

            ' Set ID fields to new ID, reset dirty and return success.
            If ProcResult.Success Then
                ' Storing the returned ID means a refresh after the first save, with IsInitialised
                ' set, reloads the row just written.
                .TaxReturnID = ProcResult.ReturnValue
                IsDirty = False
            Else
                ' Only failures that are not validation failures are logged. Validation failures
                ' are shown to the user without logging, and both kinds get the same message box.
                If ProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(ProcResult)
                MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Set HasRowVersionValidation.
            _cfg.HasRowVersionValidation = ProcResult.HasRowVersionValidation

            ' Return success of data save.
            Return ProcResult.Success

        End With

    End Function

#End Region

End Class
End Namespace
