' Moves one tax-employer record between the data layer and the editor controls held in the
' configuration's Fields. RefreshControls runs first: on first load it clears every field, then
' calls LoadScreenData to put the record into SCREENDATA, fills the lookup combos and copies each
' column into its control. When there is no employer id, a few values come from the parent tax
' return or the address instead. Main_PreSave, Main_Save and Delete then send field values back
' and show any failure in a message box. IsDirty is cleared after a completed refresh and after a
' successful save.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TaxEmployerSilo = TELRAREL.Common.DAL.Silos.TaxEmployer

Namespace TaxEmployer.Editor
Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared by the constructor, at the end of a completed RefreshControls, and after a
    ''' successful Main_Save; this class never sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Sub New(configuration As Configuration)
        _cfg = configuration
        Me.IsDirty = False
    End Sub

    ''' <summary>
    ''' Fills SCREENDATA.CacheItem with the single row for the current employer id. It throws
    ''' ScreenDataException when the fetch fails, and throws it with the second flag True when the
    ''' result is not exactly one row. With no id the cache item is set to Nothing, so
    ''' RefreshControls cannot read an earlier record's row.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .TaxEmployerID.HasValue Then
                Dim cacheItem = RENNONOR.DataLayer.TaxEmployer.Get(.TaxEmployerID, Nothing)
                If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False, False)
                If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True, False)
                SCREENDATA.CacheItem = cacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub


    Public Sub RefreshControls()
        With _cfg.Fields

            ' Event suppression covers the whole binding. The Finally block turns it off again, so
            ' an exception from any fetch or ScreenDataException still leaves events enabled.
            WFSV.IsSuppressEvents = True
            Try

            ' Runs only before the screen is initialised: every field is reset, then the employer
            ' id is taken from the spawn parameters. A Nothing id there means a new record, which
            ' keeps these blank values.
            If Me._cfg.IsInitialised = False Then

                .EmployerAddressID = Nothing
                .HasNoProformaData = False
                .HasProformaData = False
                .TaxEmployerID = Nothing
                .TaxReturnID = Nothing
                .DefaultCurrencyIDComboBox.SelectedValue = Nothing
                .EmployerNameTextBox.Value = Nothing
                .EmployerTypeIDComboBox.SelectedValue = Nothing
                .EmploymentEndDateDatePicker.Value = Nothing
                .EmploymentStartDateDatePicker.Value = Nothing
                .OtherEmployerTypeNameTextBox.Value = Nothing
                .TSJTypeIDComboBox.SelectedValue = Nothing
                .InclSpouse_IsNo = False
                .TaxReturnStatusID_IsFinal = False
                .VersionNo = Nothing
                .EmployerFullAddressTextBox.Value = Nothing

                .TaxEmployerID = Me._cfg.SpawnParameters.TaxEmployerID

            End If

            ' Loading must follow the id assignment above, because LoadScreenData decides between
            ' fetching and clearing based on that id.
            LoadScreenData()
            ' Leaving here skips the binding below and the IsDirty reset after the Try block.
            If Me._cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If


            ' Each record column is read only when an id exists. For a new record the value stays
            ' at its reset default or at what the user entered.
            If .TaxEmployerID IsNot Nothing Then .EmployerAddressID = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(TaxEmployerSilo.Fields.EMPLOYERADDRESSID, True)
            If .TaxEmployerID IsNot Nothing Then .HasNoProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxEmployerSilo.Fields.HASNOPROFORMADATA, True)
            ' The caption shows a required marker only when HasNoProformaData is True, so it
            ' relies on the flag being read on the line above.
            If .HasNoProformaData = True Then .EmploymentStartDateDatePicker_Label.Caption = "Employment Start Date: *" Else .EmploymentStartDateDatePicker_Label.Caption = "Employment Start Date: "
            If .TaxEmployerID IsNot Nothing Then .HasProformaData = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxEmployerSilo.Fields.HASPROFORMADATA, True)
            If .TaxEmployerID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(TaxEmployerSilo.Fields.TAXRETURNID, True)
            ' Only for a new record on first load: the tax return comes from the spawn parameters,
            ' which lets the tax-return lookups below and Main_Save use it.
            If .TaxEmployerID Is Nothing AndAlso Me._cfg.IsInitialised = False Then .TaxReturnID = Me._cfg.SpawnParameters.TaxReturnID

            ' DefaultCurrencyIDComboBox (Currency)
            SCREENDATA.DefaultCurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get(Nothing, False, False, Nothing)
            If Not SCREENDATA.DefaultCurrencyIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DefaultCurrencyIDComboBox_CACHEITEM, False, False)
            ' The list is reloaded on every refresh and filled before the stored id is selected,
            ' so the selection has an item to match.
            .DefaultCurrencyIDComboBox.Initialize(SCREENDATA.DefaultCurrencyIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Currency.Fields.CURRENCYID, Common.DAL.Silos.Currency.Fields.CURRENCYCODE)
            If .TaxEmployerID IsNot Nothing Then .DefaultCurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(TaxEmployerSilo.Fields.DEFAULTCURRENCYID, True)

            If .TaxEmployerID IsNot Nothing Then .EmployerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxEmployerSilo.Fields.EMPLOYERNAME, True)

            ' EmployerTypeIDComboBox (EmployerType)
            SCREENDATA.EmployerTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.EmployerType.Get(Nothing, Nothing)
            If Not SCREENDATA.EmployerTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.EmployerTypeIDComboBox_CACHEITEM, False, False)
            .EmployerTypeIDComboBox.Initialize(SCREENDATA.EmployerTypeIDComboBox_CACHEITEM.Data, EmployerType.Fields.EMPLOYERTYPEID, EmployerType.Fields.EMPLOYERTYPENAME)
            If .TaxEmployerID IsNot Nothing Then .EmployerTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(TaxEmployerSilo.Fields.EMPLOYERTYPEID, True)

            If .TaxEmployerID IsNot Nothing Then .EmploymentEndDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of DateTime))(TaxEmployerSilo.Fields.EMPLOYMENTENDDATE, True)
            If .TaxEmployerID IsNot Nothing Then .EmploymentStartDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of DateTime))(TaxEmployerSilo.Fields.EMPLOYMENTSTARTDATE, True)
            If .TaxEmployerID IsNot Nothing Then .OtherEmployerTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxEmployerSilo.Fields.OTHEREMPLOYERTYPENAME, True)

            ' TSJTypeIDComboBox (TSJType)
            SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(Nothing, True, Nothing)
            If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM, False, False)
            .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, TSJType.Fields.TSJTYPEID, TSJType.Fields.TSJTYPENAME)
            If .TaxEmployerID IsNot Nothing Then .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(TaxEmployerSilo.Fields.TSJTYPEID, True)

            If .TaxEmployerID IsNot Nothing Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxEmployerSilo.Fields.INCLSPOUSE_ISNO, True)
            ' For a new employer with a tax return, the spouse flag, final status and version
            ' number come from the tax return row instead. For example, TaxEmployerID Nothing with
            ' TaxReturnID set reads TaxReturn_Simple. If both are Nothing, these fields keep their
            ' reset values.
            If .TaxEmployerID Is Nothing Then If .TaxReturnID IsNot Nothing Then .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
            If .TaxEmployerID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(TaxEmployerSilo.Fields.TAXRETURNSTATUSID_ISFINAL, True)
            If .TaxEmployerID Is Nothing Then If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
            If .TaxEmployerID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(TaxEmployerSilo.Fields.VERSIONNO, True)
            If .TaxEmployerID Is Nothing Then If .TaxReturnID IsNot Nothing Then .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Nullable(Of Integer))(TaxReturn_Simple.Fields.VERSIONNO, True)
            If .TaxEmployerID IsNot Nothing Then .EmployerFullAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TaxEmployerSilo.Fields.EMPLOYERFULLADDRESS, True)
            ' On first load of a new record, EmployerAddressID was reset to Nothing and not read
            ' from the cache, so this fetch runs only on a later refresh after that id has been
            ' set.
            If .TaxEmployerID Is Nothing Then If .EmployerAddressID IsNot Nothing Then .EmployerFullAddressTextBox.Value = RENNONOR.DataLayer.Address.Get(.EmployerAddressID, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.FULLADDRESS, True)

            Finally
                WFSV.IsSuppressEvents = False
            End Try

            ' Reached only when the whole binding completed without an exception or an abort.
            IsDirty = False

        End With
    End Sub

    ''' <summary>
    ''' Records the current date values as the controls' baseline. It is meant to be called after
    ''' RefreshControls, so the baseline matches the loaded data.
    ''' </summary>
    Public Sub SetControlInitialValues()
        With _cfg.Fields
            .EmploymentEndDateDatePicker.InitialValue = .EmploymentEndDateDatePicker.Value
            .EmploymentStartDateDatePicker.InitialValue = .EmploymentStartDateDatePicker.Value
        End With
    End Sub

    Public Function GetScreenSubTitle() As String
        ' The employer name as currently shown in the control, which may include unsaved edits.
        Return CStr(_cfg.Fields.EmployerNameTextBox.Value)
    End Function

    ''' <summary>
    ''' No rule adds to the list here, so this shows nothing and returns True. Messages added to the
    ''' list would be joined one per line, and the save would be blocked.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim validationMessages As New List(Of String)
            If validationMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationMessages), False)
            Return validationMessages.Count = 0
        End With
    End Function

    Public Function Main_Save() As Boolean
        With _cfg.Fields
            ' Arguments are positional and must match the data layer's parameter order; the two
            ' Nothing values fill parameters this screen does not supply.
            Dim procResult = RENNONOR.DataLayer.TaxEmployer.Save(
             .TaxEmployerID,
             .TaxReturnID,
             CStr(.EmployerNameTextBox.Value),
             .TSJTypeIDComboBox.SelectedValue,
             .EmployerAddressID,
             .EmploymentStartDateDatePicker.Value,
             .EmploymentEndDateDatePicker.Value,
             Nothing,
             .DefaultCurrencyIDComboBox.SelectedValue,
             .EmployerTypeIDComboBox.SelectedValue,
             CStr(.OtherEmployerTypeNameTextBox.Value),
             Nothing
            )
            If procResult.Success Then
                ' A new record takes its id from the return value, so later saves and refreshes
                ' treat it as existing.
                .TaxEmployerID = procResult.ReturnValue
                Me.IsDirty = False
            Else
                ' Only non-validation failures are logged. The user message is shown for every
                ' failure.
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
            End If
            ' Recorded after both success and failure, so the configuration reflects the latest
            ' save attempt.
            Me._cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
            Return procResult.Success
        End With
    End Function

    ''' <summary>
    ''' Deletes the row for the current employer id, using the same error handling as Main_Save. The
    ''' result tells the caller whether the delete succeeded; the fields themselves are left
    ''' unchanged.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim procResult = RENNONOR.DataLayer.TaxEmployer.Delete(
        _cfg.Fields.TaxEmployerID,
        Nothing,
        Nothing
       )
        If procResult.Success Then
            Return True
        Else
            If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
            MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
            Return False
        End If
    End Function

End Class
End Namespace
