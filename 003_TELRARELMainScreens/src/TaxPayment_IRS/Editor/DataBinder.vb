' Loads a tax payment record into an editor screen's fields, checks the amount, and saves or
' deletes the record through the data layer. RefreshControls clears the fields on first use and
' has LoadScreenData put the payment row into the shared SCREENDATA.CacheItem. It then fills both
' combo boxes from lookup lists and copies each field from the payment row for an existing record,
' or from the linked tax return for a new one. Main_PreSave validates the amount before Main_Save
' writes the fields back and keeps the returned ID. IsSuppressEvents stays true for the whole
' refresh and is reset in a Finally block.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers

Namespace TaxPayment_IRS.Editor

    Public Class DataBinder

        ''' <summary>
        ''' Shared screen configuration that supplies the field set, the spawn parameters and the
        ''' initialised and abort flags, and receives the row-version result of a save.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared after a completed refresh and after a successful save; nothing in this class
        ''' sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Fetches the payment row by TaxPaymentID and throws ScreenDataException if the fetch
        ''' fails, or with the extra True flag if it does not return exactly one row. With no ID the
        ''' cache item is set to Nothing, so every later read from it is guarded by a TaxPaymentID
        ''' check.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .TaxPaymentID IsNot Nothing Then
                    Dim cacheItem = RENNONOR.DataLayer.TaxPayment.[Get](.TaxPaymentID)
                    If Not cacheItem.Success Then Throw New Structures.ScreenDataException(cacheItem)
                    If Not cacheItem.IsSingleRow Then Throw New Structures.ScreenDataException(cacheItem, True)
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Order matters here: TaxReturnID must be settled before the spouse, version, status and
        ''' version-number fields, because their unlinked branches query TaxReturn_Simple by that
        ''' ID.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                Settings.WFSV.IsSuppressEvents = True
                Try
                ' Reset happens only on first use, and the ID then comes from the spawn
                ' parameters. On later refreshes the current ID is kept, including one stored by
                ' Main_Save after an insert, so the saved row is reloaded.
                If Not _cfg.IsInitialised Then
                    .TaxPaymentID = Nothing
                    .TaxReturnID = Nothing
                    .PaymentBasisTypeIDComboBox.SelectedValue = Nothing
                    .TaxAmtTextBox.Value = Nothing
                    .TaxDateDatePicker.Value = Nothing
                    .TSJTypeIDComboBox.SelectedValue = Nothing
                    .InclSpouse_IsNo = False
                    .IsVersion2OrGreater = False
                    .TaxReturnStatusID_IsFinal = False
                    .VersionNo = Nothing
                    .TaxPaymentID = _cfg.SpawnParameters.TaxPaymentID
                End If

                LoadScreenData()

                ' Events are switched back on here before leaving, and the Finally block does the
                ' same again.
                If _cfg.IsAbortAndClose Then
                    Settings.WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' An existing payment takes its return ID from the row. A new payment takes it
                ' from the spawn parameters only on first load, and on later refreshes keeps the
                ' value already in the fields.
                If .TaxPaymentID IsNot Nothing Then .TaxReturnID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxPayment.Fields.TAXRETURNID)     ' Linked to a field
                If .TaxPaymentID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxReturnID = _cfg.SpawnParameters.TaxReturnID                                         ' Unlinked.

                ' The lookup list is reloaded on every refresh before the saved selection is
                ' applied, so the selected value can match an item in the list.
                SCREENDATA.PaymentBasisTypeIDComboBox_CACHEITEM =
                RENNONOR.DataLayer.PaymentBasisType.Get(
                    Nothing,
                    1
                )
                If Not SCREENDATA.PaymentBasisTypeIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.PaymentBasisTypeIDComboBox_CACHEITEM)
                .PaymentBasisTypeIDComboBox.Initialize(SCREENDATA.PaymentBasisTypeIDComboBox_CACHEITEM.Data, Silos.PaymentBasisType.Fields.PAYMENTBASISTYPEID, Silos.PaymentBasisType.Fields.PAYMENTBASISTYPENAME)
                If .TaxPaymentID IsNot Nothing Then .PaymentBasisTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxPayment.Fields.PAYMENTBASISTYPEID)     ' Linked to a field

                If .TaxPaymentID IsNot Nothing Then .TaxAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TaxPayment.Fields.TAXAMT)     ' Linked to a field

                If .TaxPaymentID IsNot Nothing Then .TaxDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TaxPayment.Fields.TAXDATE)     ' Linked to a field

                SCREENDATA.TSJTypeIDComboBox_CACHEITEM =
                RENNONOR.DataLayer.TSJType.Get(
                    Nothing,
                    False
                )
                If Not SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.TSJTypeIDComboBox_CACHEITEM)
                .TSJTypeIDComboBox.Initialize(SCREENDATA.TSJTypeIDComboBox_CACHEITEM.Data, Silos.TSJType.Fields.TSJTYPEID, Silos.TSJType.Fields.TSJTYPENAME)
                If .TaxPaymentID IsNot Nothing Then .TSJTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxPayment.Fields.TSJTYPEID)     ' Linked to a field

                If .TaxPaymentID IsNot Nothing Then .InclSpouse_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxPayment.Fields.INCLSPOUSE_ISNO)     ' Linked to a field
                ' A new payment copies the flag from its tax return; for example, with
                ' TaxPaymentID Nothing and TaxReturnID 42, it reads return 42's INCLSPOUSE_ISNO.
                ' If both IDs are Nothing, the reset default of False stays.
                If .TaxPaymentID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.[Get](
                    .TaxReturnID
                ).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO)                        ' Unlinked

                If .TaxPaymentID IsNot Nothing Then .IsVersion2OrGreater = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxPayment.Fields.ISVERSION2ORGREATER)     ' Linked to a field
                If .TaxPaymentID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .IsVersion2OrGreater = RENNONOR.DataLayer.TaxReturn_Simple.[Get](
                    .TaxReturnID
                ).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.ISVERSION2ORGREATER)                        ' Unlinked

                ' BEGIN ASTERISK VALIDATION =================================================
                If .IsVersion2OrGreater = True Then
                    ' The asterisk only changes the label caption; Main_PreSave does not check the
                    ' reason for payment.
                    .PaymentBasisTypeIDComboBox_Label.Caption = "Reason for Payment: *"
                Else
                    .PaymentBasisTypeIDComboBox_Label.Caption = "Reason for Payment: "
                End If
                ' END ASTERISK VALIDATION =================================================

                If .TaxPaymentID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.TaxPayment.Fields.TAXRETURNSTATUSID_ISFINAL)     ' Linked to a field
                If .TaxPaymentID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.[Get](
                    .TaxReturnID
                ).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL)                        ' Unlinked

                If .TaxPaymentID IsNot Nothing Then .VersionNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TaxPayment.Fields.VERSIONNO)     ' Linked to a field
                ' Like the fields above, VersionNo keeps its reset value of Nothing when neither a
                ' payment ID nor a return ID is set.
                If .TaxPaymentID Is Nothing AndAlso .TaxReturnID IsNot Nothing Then .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.[Get](
                    .TaxReturnID
                ).GetSingleValue(Of Integer?)(Silos.TaxReturn_Simple.Fields.VERSIONNO)                        ' Unlinked


                Settings.WFSV.IsSuppressEvents = False
                ' Reached only when the refresh completes; an exception thrown above leaves
                ' IsDirty as it was.
                Me.IsDirty = False
                Finally
                    ' Runs even when a ScreenDataException is thrown, so a failed load does not
                    ' leave events suppressed.
                    Settings.WFSV.IsSuppressEvents = False
                End Try
            End With

        End Sub

        ''' <summary>
        ''' Records only the date picker's current value as its initial value; no other control's
        ''' value is recorded here.
        ''' </summary>
        Public Sub SetControlInitialValues()

            With _cfg.Fields

                .TaxDateDatePicker.InitialValue = .TaxDateDatePicker.Value

            End With

        End Sub

        Public Function Main_PreSave() As Boolean

            With _cfg.Fields

                Dim errors = New List(Of String)

                ' A Nothing amount skips the check. With MinValue 0 and a value of -5, one error
                ' line quoting the minimum is added.
                If .TaxAmtTextBox.Value IsNot Nothing AndAlso .TaxAmtTextBox.Value < .TaxAmtTextBox.MinValue Then errors.Add($"* Tax Amt is less than the minimum value ({ .TaxAmtTextBox.MinValue})")

                ' All errors are joined with new lines and shown in a single message box.
                If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors))

                Return (errors.Count = 0)
            End With

        End Function

        Public Function Main_Save() As Boolean

            With _cfg.Fields
                ' For a new record the ID passed is Nothing; the combo selections and control
                ' values are passed as they stand.
                Dim procResult = RENNONOR.DataLayer.TaxPayment_IRS.Save(
                .TaxPaymentID,
                .TaxReturnID,
                .TSJTypeIDComboBox.SelectedValue,
                .PaymentBasisTypeIDComboBox.SelectedValue,
                .TaxDateDatePicker.Value,
                .TaxAmtTextBox.Value
                )
                If procResult.Success Then
                    ' Later refreshes and saves use this ID, so the screen moves from the unlinked
                    ' path to the linked path.
                    .TaxPaymentID = procResult.ReturnValue     ' If this is an INSERT then store the new ID
                    Me.IsDirty = False
                Else
                    ' Only non-validation failures are logged, but the user message is shown in
                    ' both cases.
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
                End If
                ' Copied whether or not the save succeeded, so the configuration reflects the
                ' latest attempt.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
                Return procResult.Success
            End With

        End Function

        ''' <summary>
        ''' Deletes by the current TaxPaymentID and leaves the fields and IsDirty unchanged; on
        ''' failure it logs non-validation errors and shows the message, as Main_Save does.
        ''' </summary>
        Public Function Delete() As Boolean
            Dim procResult = RENNONOR.DataLayer.TaxPayment.Delete(
                _cfg.Fields.TaxPaymentID
                )
            If procResult.Success Then
                Return True
            Else
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
                Return False
            End If
        End Function

    End Class

End Namespace
