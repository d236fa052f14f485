Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxGift_FromCorp.Editor
    ''' <summary>
    ''' Apart from IsDirty, all screen state lives in the Configuration fields and in SCREENDATA, so
    ''' this class can be rebuilt from a Configuration without losing values.
    ''' </summary>
    Public Class DataBinder
        ' This class is used to data-bind to controls.
        ' This distinct object with it's own scope, prevents clutter in the Configuration object.
        ' This is Mediator class which sits between the Configuration and Controls - access them both.

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Reset to False at construction, at the end of each refresh and after a successful save.
        ''' Nothing in this class sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            Me.IsDirty = False
        End Sub

        'LOAD SCREEN DATA ------------------------------------------------------------------------
        Private Sub LoadScreenData()
            With _cfg.Fields
                ' A TaxGiftID of Nothing means add-new. The cache item is then Nothing, so every
                ' later read from SCREENDATA.CacheItem must stay behind an "IsNot Nothing" check
                ' on TaxGiftID.
                If .TaxGiftID IsNot Nothing Then
                    'EDIT record
                    Dim cacheItem = RENNONOR.DataLayer.TaxGift.Get(.TaxGiftID)
                    If Not cacheItem.Success Then Throw New Common.Structures.ScreenDataException(cacheItem, isDoubleDataMissing:=False)
                    ' A successful read that is not exactly one row (zero rows or several) is
                    ' reported with isDoubleDataMissing True. A failed read is reported with False
                    ' on the line above.
                    If Not cacheItem.IsSingleRow Then Throw New Common.Structures.ScreenDataException(cacheItem, isDoubleDataMissing:=True)
                    SCREENDATA.CacheItem = cacheItem
                Else
                    'ADD-NEW record
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        'REFRESH CONTROLS --------------------------------------------------------------------------------------------------------
        Public Sub RefreshControls()
            'NOTE: Initial Values. For data-bound controls: 
            '   Set initial values from DB for newly loaded record which will be the default to restore to on Refresh (F5).
            '   (Do this in this sub when dynamically loading control data, for static controls do it in the Form code). 
            '   Note both DateTimePicker and ComboBox controls use these to determine dirty settings.

            With _cfg.Fields
                ' Everything from here to the end of the method assigns controls with events
                ' suppressed. Each path out of the method must set the flag back to False, as the
                ' abort branch below and the final step both do.
                WFSV.IsSuppressEvents = True
                Try

                'Init required fields in case loading fails half-way through. 
                If Not _cfg.IsInitialised Then
                    ' These resets run only on the first load. On a refresh they are skipped, and
                    ' each field keeps its value unless it is reassigned below.
                    .GiftFullName = Nothing
                    .TaxGiftID = Nothing                    'Primary Key. We need these two internally.
                    .TaxReturnID = Nothing                  'They are hidden fields not real controls.
                    '
                    .CurrencyIDComboBox.SelectedValue = Nothing
                    .GiftAmtTextBox.Value = Nothing
                    .GiftCorpTypeIDComboBox.SelectedValue = Nothing
                    .GiftDateDatePicker.Value = Nothing
                    .GiftDescTextBox.Value = Nothing
                    .GiftReasonTextTextBox.Value = Nothing
                    .GiftToFromTextTextBox.Value = Nothing
                    .TSJTypeIDComboBox.SelectedValue = Nothing
                    .InclSpouse_IsNo = False
                    .TaxReturnStatusID_IsFinal = False
                    .VersionNo = Nothing

                    ' This is the only place the key is taken from the spawn parameters, and only
                    ' on the first load. After a save, the new ID written back by Main_Save
                    ' survives a Refresh (F5), so an added record reloads as an edit.
                    .TaxGiftID = _cfg.SpawnParameters.TaxGiftID     'Set the PK (if referencing DataBound control) only once here. Actual column named TaxGiftID.
                End If

                'Always reload screen data. Even if the initialized flag is set, this is required for refresh (F5).
                LoadScreenData()
                ' Events were switched off above, so this early return has to switch them back on
                ' itself; otherwise the form would keep ignoring control events after an aborted
                ' load.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Return
                End If

                'Assign screen data to controls and/or set default value, supports Refresh (F5) when Initialised.
                'This is done even if the initialised flag is set to support Refresh (F5).
                If .TaxGiftID IsNot Nothing Then .GiftFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxGift.Fields.GIFTFULLNAME, True)
                ' On an edit the parent key comes from the stored record. On an add-new it is
                ' taken from the spawn parameters only on the first load. A refresh of an unsaved
                ' new record keeps the earlier value because the init block does not run again.
                If .TaxGiftID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxGift.Fields.TAXRETURNID, True)

                'Assign the FK from the parent. Actual column named TaxReturnID.
                If .TaxGiftID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID


                '***************************************************************************************************************    ControlInst.Value
                'CurrencyIDComboBox (ComboBox - Select) ~~~~~~~~~~~~~~~~~~~~~~~
                'NOTE: We ALWAYS populate the ComboBox to force first item selection. Do this outside the Initialised flag - only reinitialise on refresh (F5).
                SCREENDATA.CurrencyIDComboBox_CACHEITEM = RENNONOR.DataLayer.Currency.Get()
                ' If a lookup list fails to load, the exception stops the rest of the refresh, so
                ' the remaining controls keep their previous values.
                If Not SCREENDATA.CurrencyIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.CurrencyIDComboBox_CACHEITEM, isDoubleDataMissing:=False)
                .CurrencyIDComboBox.Initialize(SCREENDATA.CurrencyIDComboBox_CACHEITEM.Data, DAL.Silos.Currency.Fields.CURRENCYID, DAL.Silos.Currency.Fields.CURRENCYCODE)

                'Assign screen data to controls and/or set default value, supports Refresh (F5) when Initialised.
                'This is done even if the initialised flag is set to support Refresh (F5).
                'NOTE: Only set the ComboBoxes selected value for an EDIT. For Base/New the first item is alwasy selected and DO NOT reset because this sets the control dirty.
                If .TaxGiftID IsNot Nothing Then .CurrencyIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxGift.Fields.CURRENCYID, True)

                '***************************************************************************************************************    ControlInst.Value
                'GiftAmtTextBox (TextBox - Decimal Numeric) ~~~~~~~~~~~~~~~~~~~~~~~
                '**************************************************************************
                'NOTE: Use an appropriate data-bind method according to the control type.   
                If .TaxGiftID IsNot Nothing Then .GiftAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.TaxGift.Fields.GIFTAMT, True)

                '***************************************************************************************************************    ControlInst.ValueAssignment (.SelectedValue or .Value)
                'GiftCorpTypeIDComboBox (ComboBox - Select) ~~~~~~~~~~~~~~~~~~~~~~~
                'NOTE: We ALWAYS populate the ComboBox to force first item selection. Do this outside the Initialised flag - only reinitialise on refresh (F5).
                SCREENDATA.GiftCorpTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.GiftCorpType.Get()
                If Not SCREENDATA.GiftCorpTypeIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.GiftCorpTypeIDComboBox_CACHEITEM, isDoubleDataMissing:=False)
                .GiftCorpTypeIDComboBox.Initialize(SCREENDATA.GiftCorpTypeIDComboBox_CACHEITEM.Data, DAL.Silos.GiftCorpType.Fields.GIFTCORPTYPEID, DAL.Silos.GiftCorpType.Fields.GIFTCORPTYPENAME)

                'Assign screen data to controls and/or set default value, supports Refresh (F5) when Initialised.
                'This is done even if the initialised flag is set to support Refresh (F5).
                'NOTE: Only set the ComboBoxes selected value for an EDIT. For Base/New the first item is alwasy selected and DO NOT reset because this sets the control dirty.
                If .TaxGiftID IsNot Nothing Then .GiftCorpTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxGift.Fields.GIFTCORPTYPEID, True)

                '***************************************************************************************************************    ControlInst.Value
                'GiftDateDatePicker (DateTimePicker - Date) ~~~~~~~~~~~~~~~~~~~~~~~
                '**************************************************************************
                'NOTE: Use an appropriate data-bind method according to the control type.   
                If .TaxGiftID IsNot Nothing Then .GiftDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.TaxGift.Fields.GIFTDATE, True)

                '***************************************************************************************************************    ControlInst.Value
                'GiftDescTextBox (TextBox - Long Desc) ~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                '**************************************************************************
                'NOTE: Use an appropriate data-bind method according to the control type.   
                If .TaxGiftID IsNot Nothing Then .GiftDescTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxGift.Fields.GIFTDESC, True)

                '***************************************************************************************************************    ControlInst.Value
                'GiftReasonTextTextBox (TextBox - Long Short) ~~~~~~~~~~~~~~~~~~~~~
                '**************************************************************************
                'NOTE: Use an appropriate data-bind method according to the control type.   
                If .TaxGiftID IsNot Nothing Then .GiftReasonTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxGift.Fields.GIFTREASONTEXT, True)

                '***************************************************************************************************************    ControlInst.Value
                'GiftToFromTextTextBox (TextBox - Long Short) ~~~~~~~~~~~~~~~~~~~~~
                '**************************************************************************
                'NOTE: Use an appropriate data-bind method according to the control type.   
                If .TaxGiftID IsNot Nothing Then .GiftToFromTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxGift.Fields.GIFTTOFROMTEXT, True)

                '***************************************************************************************************************    ControlInst.Value
                'TSJTypeIDComboBox (ComboBox - Select) ~~~~~~~~~~~~~~~~~~~~~~~~~~~
                'NOTE: We ALWAYS populate the ComboBox to force first item selection. Do this outside the Initialised flag - only reinitialise on refresh (F5).
                SCREENDATA.TSJTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TSJType.Get(isWithBlankRow:=False)
                If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM, isDoubleDataMissing:=False)
                .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, DAL.Silos.TSJType.Fields.TSJTYPEID, DAL.Silos.TSJType.Fields.TSJTYPENAME)

                'Assign screen data to controls and/or set default value, supports Refresh (F5) when Initialised.
                'This is done even if the initialised flag is set to support Refresh (F5).
                'NOTE: Only set the ComboBoxes selected value for an EDIT. For Base/New the first item is alwasy selected and DO NOT reset because this sets the control dirty.
                If .TaxGiftID IsNot Nothing Then .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxGift.Fields.TSJTYPEID, True)

                '***************************************************************************************************************    ControlInst.Value
                'InclSpouse_IsNo (CheckBox - 2 State) ~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

                'NOTE: Use the internal (hidden) lookup field (same field name as control but with IsNo appended) and set value for both screen data and no record.
                'TaxReturnID (from Parent FK). The internal object determines both the Yes and No value from the No field.
                'Edit: Assign screen data to internal lookup field if NOT an ADD-NEW record.
                If .TaxGiftID IsNot Nothing Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxGift.Fields.INCLSPOUSE_ISNO, True)
                ' On an add-new these hidden flags come from the parent tax return. If TaxReturnID
                ' is Nothing they keep their current value: False from the init block on the first
                ' load, or the previous value on a refresh.
                If .TaxGiftID Is Nothing Then
                    'Add-New: Set value from parent screen (pass by param) FK value.
                    If .TaxReturnID IsNot Nothing Then .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
                End If

                '***************************************************************************************************************    ControlInst.Value
                'TaxReturnStatusID_IsFinal (CheckBox - 2 State) ~~~~~~~~~~~~~~~~~~~

                'NOTE: Use the internal (hidden) lookup field (same field name as control but with IsFinal appended) and set value for both screen data and no record.
                'TaxReturnID (from Parent FK). The internal object determines both the Yes and No value from the No field.
                'Edit: Assign screen data to internal lookup field if NOT an ADD-NEW record.
                If .TaxGiftID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxGift.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                ' Same rule as InclSpouse_IsNo: an add-new takes the final-status flag from the
                ' parent tax return, an edit takes it from the record.
                If .TaxGiftID Is Nothing Then
                    'Add-New: Set value from parent screen (pass by param) FK value.
                    If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                End If

                '***************************************************************************************************************    ControlInst.Value
                'VersionNo (TextBox - Numeric) ~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                '**************************************************************************
                'NOTE: Use an appropriate data-bind method according to the control type.   
                'Edit: Assign screen data to internal lookup field if NOT an ADD-NEW record.
                If .TaxGiftID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxGift.Fields.VERSIONNO, True)
                ' On an add-new, VersionNo is read from the parent tax return rather than from a
                ' TaxGift row. It stays Nothing when there is no parent key.
                If .TaxGiftID Is Nothing Then
                    'Add-New: Set value from parent screen (pass by param) FK value.
                    If .TaxReturnID IsNot Nothing Then .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO, True)
                End If

                '***************************************************************************************************************************************************
                WFSV.IsSuppressEvents = False
                ' Cleared after the reload so a Refresh (F5) also discards the dirty state of any
                ' pending edits.
                Me.IsDirty = False
                Finally
                    WFSV.IsSuppressEvents = False
                End Try
            End With
        End Sub

        'INITIAL VALUES (call after the initial refresh controls) -----------------------------------------------------------------------------
        Public Sub SetControlInitialValues()

            ' Call only after the first RefreshControls. The initial date is then the loaded value
            ' on an edit, or Nothing on an add-new, which is what the picker compares against to
            ' decide whether it is dirty.
            With _cfg.Fields
                '***************************************************************************************************************
                '-----------------------------------------------------------------------------------------------------
                '.ControlInstanceName.Value = Initial value of control cast to the correct datatype.
                '-----------------------------------------------------------------------------------------------------
                .GiftDateDatePicker.InitialValue = .GiftDateDatePicker.Value    'Updates the internal variable to track whether the initial value is set or not.

            End With

        End Sub

        ''' <summary>
        ''' Returns Nothing for an add-new record, because GiftFullName is only filled when
        ''' TaxGiftID is set at load.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            Return _cfg.Fields.GiftFullName
        End Function

        'PRE-SAVE handle VALIDATION CONTROLS for pre-save checks. ----------------------------------------------------
        Public Function Main_PreSave() As Boolean
            Dim retMsgs As New List(Of String)

            ' A blank amount (Nothing) is not checked against the minimum here. For example, a
            ' Value of 0 with a MinValue of 1 adds "* Gift Amt is less than the minimum value
            ' (1)".
            With _cfg.Fields

                '----------------------------------------------------------------------
                'NumericTextBoxes
                '----------------------------------------------------------------------
                'GiftAmtTextBox minimum value (use numeric min instead of validation - expression - see TelerikValidationProvider)
                If (.GiftAmtTextBox.Value IsNot Nothing) AndAlso (.GiftAmtTextBox.Value < .GiftAmtTextBox.MinValue) Then retMsgs.Add($"* Gift Amt is less than the minimum value ({.GiftAmtTextBox.MinValue})")

                ' All messages are shown together in one box, one per line.
                If retMsgs.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, retMsgs))

            End With
            ' True only when no message was collected, so the caller should not go on to save on
            ' False.
            Return retMsgs.Count = 0
        End Function

        'SAVE  ------------------------------------------------------------------------------------------------------------------------------------------------
        Public Function Main_Save() As Boolean
            ' The arguments are positional and must follow the order of the Save parameters, which
            ' differs from the order of the mapping list above. The tenth argument is always
            ' passed as Nothing.
            With _cfg.Fields

                '------------------------------------------------------------------------------------------------
                '   SCREEN CONTROLS (dependant on specific BAL save requirements)
                '------------------------------------------------------------------------------------------------
                ' CurrencyIDComboBox                Maps to param -    @CurrencyID
                ' GiftAmtTextBox                    Maps to param -    @GiftAmt
                ' GiftCorpTypeIDComboBox            Maps to param -    @GiftCorpTypeID
                ' GiftDateDatePicker                Maps to param -    @GiftDate
                ' GiftDescTextBox                   Maps to param -    @GiftDesc
                ' GiftReasonTextTextBox             Maps to param -    @GiftReasonText
                ' GiftToFromTextTextBox             Maps to param -    @GiftToFromText
                ' TSJTypeIDComboBox                 Maps to param -    @TSJTypeID

                '------------------------------------------------------------------------------------------------
                '   SCREEN FIELDS (BAL SPROC call parameters only - any order). Also internal - not databound to a screen control.
                '------------------------------------------------------------------------------------------------
                '.TaxGiftID                         Maps to param -    @TaxGiftID
                '.TaxReturnID                       Maps to param -    @TaxReturnID

                '------------------------------------------------------------------------------------------------
                'BAL EXEC: TaxGift_FromCorp.Save
                Dim result = RENNONOR.DataLayer.TaxGift_FromCorp.Save(
                                                       .TaxGiftID,
                                                       .TaxReturnID,
                                                       .TSJTypeIDComboBox.SelectedValue,
                                                       .CurrencyIDComboBox.SelectedValue,
                                                       .GiftAmtTextBox.Value,
                                                       .GiftDateDatePicker.Value,
                                                       .GiftDescTextBox.Value,
                                                       .GiftToFromTextTextBox.Value,
                                                       .GiftReasonTextTextBox.Value,
                                                       Nothing,
                                                       .GiftCorpTypeIDComboBox.SelectedValue
                                               )

                'Check for errors.
                If result.Success Then
                    ' The returned ID replaces TaxGiftID even when it was already set. This turns
                    ' an add-new into an edit for later refreshes and for Delete.
                    .TaxGiftID = result.ReturnValue 'Assign new record ID.
                    Me.IsDirty = False
                Else
                    ' Only non-validation failures are logged. The user sees the error message in
                    ' both cases.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If

                ' Copied on both success and failure, so the caller can see a row-version
                ' validation result even when the save failed.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                Return result.Success
            End With
        End Function

        'Delete -------------------------------------------------------------------------------------------------------------------------------------------------
        Public Function [Delete]() As Boolean
            ' Uses whatever key is current, including one just assigned by Main_Save.
            Dim result = RENNONOR.DataLayer.TaxGift.Delete(_cfg.Fields.TaxGiftID)
            If Not result.Success Then
                ' Same handling as Save: log only non-validation failures and always show the
                ' message.
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                MessageBoxHelper.ShowOK(result.UserErrorMessage)
            End If

            Return result.Success
        End Function

    End Class

End Namespace
