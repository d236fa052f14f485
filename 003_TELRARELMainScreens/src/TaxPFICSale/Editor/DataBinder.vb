' Moves one tax PFIC sale record between the data layer and the editor screen's controls, and
' saves or deletes it. RefreshControls calls LoadScreenData to place the record in the shared
' SCREENDATA cache, then fills each control from that cache. For a new sale it instead takes the
' parent TaxPFICID from the spawn parameters and reads the flags and name from the parent record.
' Main_PreSave checks minimum values before Main_Save writes the fields back, and Delete removes
' the current sale. Every method works through the Fields object of the configuration passed to
' the constructor.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace TaxPFICSale.Editor

    Public Class DataBinder

        ''' <summary>
        ''' Holds the screen's fields and controls, spawn parameters and state flags; each method
        ''' reads and writes through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared by the constructor, after a RefreshControls that completes, and after a
        ''' successful save; nothing in this class sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Throws ScreenDataException when the fetch fails or does not return a single row. With no
        ''' sale ID the cache is set to Nothing, so later reads cannot use an earlier record.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                If .TaxPFICSaleID IsNot Nothing Then
                    Dim ccItem = RENNONOR.DataLayer.TaxPFICSale.Get(.TaxPFICSaleID)
                    If Not ccItem.Success Then Throw New ScreenDataException(ccItem)
                    If Not ccItem.IsSingleRow Then Throw New ScreenDataException(ccItem, True)
                    SCREENDATA.CacheItem = ccItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If

            End With

        End Sub

        Public Sub RefreshControls()

            With _cfg.Fields

                ' Switched on before any control is set, and the Finally turns it off again even
                ' when a load or lookup throws.
                WFSV.IsSuppressEvents = True
                Try

                ' On the first fill every field is cleared and the sale ID comes from the spawn
                ' parameters; Nothing there means a new sale. Later refreshes keep the current
                ' IDs, so after Main_Save stores a new ID the refresh reloads that row.
                If Not _cfg.IsInitialised Then

                    .TaxPFICID = Nothing
                    .TaxPFICSaleID = Nothing
                    .PurchaseValueTextBox.Value = Nothing
                    .SaleDateDatePicker.Value = Nothing
                    .SaleNoOfUnitsTextBox.Value = Nothing
                    .SaleValueTextBox.Value = Nothing
                    .SoldInFullYNAnswerIDComboBox.SelectedValue = Nothing
                    .MarkToMarket_IsNo = False
                    .MarkToMarket_IsNotNo = False
                    .TaxReturnStatusID_IsFinal = False
                    .TaxPFICFullNameTextBox.Value = Nothing

                    .TaxPFICSaleID = _cfg.SpawnParameters.TaxPFICSaleID

                End If


                LoadScreenData()

                ' Suppression is also switched off here, before this early exit.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If


                ' For an existing sale the parent ID comes from the row. For a new sale it comes
                ' from the spawn parameters, but only on the first fill; later refreshes keep the
                ' current value.
                If .TaxPFICSaleID IsNot Nothing Then .TaxPFICID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxPFICSale.Fields.TaxPFICID, True)
                If .TaxPFICSaleID Is Nothing AndAlso Not _cfg.IsInitialised Then .TaxPFICID = _cfg.SpawnParameters.TaxPFICID

                If .TaxPFICSaleID IsNot Nothing Then .PurchaseValueTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.TaxPFICSale.Fields.PurchaseValue, True)

                If .TaxPFICSaleID IsNot Nothing Then .SaleDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.TaxPFICSale.Fields.SaleDate, True)

                If .TaxPFICSaleID IsNot Nothing Then .SaleNoOfUnitsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.TaxPFICSale.Fields.SaleNoOfUnits, True)

                If .TaxPFICSaleID IsNot Nothing Then .SaleValueTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.TaxPFICSale.Fields.SaleValue, True)

                ' The YNAnswer list is fetched again on each refresh and bound to the combo before
                ' its SelectedValue is assigned.
                SCREENDATA.SoldInFullYNAnswerIDComboBox_CACHEITEM = RENNONOR.DataLayer.YNAnswer.Get(False, Nothing, True)
                If Not SCREENDATA.SoldInFullYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SoldInFullYNAnswerIDComboBox_CACHEITEM)
                .SoldInFullYNAnswerIDComboBox.Initialize(SCREENDATA.SoldInFullYNAnswerIDComboBox_CACHEITEM.Data, DAL.Silos.YNAnswer.Fields.YNAnswerID, DAL.Silos.YNAnswer.Fields.YNAnswerName)
                If .TaxPFICSaleID IsNot Nothing Then .SoldInFullYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.TaxPFICSale.Fields.SoldInFullYNAnswerID, True)

                If .TaxPFICSaleID IsNot Nothing Then .MarkToMarket_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxPFICSale.Fields.MarkToMarket_IsNo, True)
                ' For a new sale each flag and the name come from the parent record, with a
                ' separate TaxPFIC_SimpleList.Get call per line. If neither ID is set, they keep
                ' the False and Nothing values set on the first fill.
                If .TaxPFICSaleID Is Nothing AndAlso .TaxPFICID IsNot Nothing Then .MarkToMarket_IsNo = RENNONOR.DataLayer.TaxPFIC_SimpleList.Get(.TaxPFICID, Nothing, False).GetSingleValue(Of Boolean)(DAL.Silos.TaxPFIC_SimpleList.Fields.MarkToMarket_IsNo, True)
                ' The caption ends in an asterisk only when MarkToMarket_IsNo is True.
                If .MarkToMarket_IsNo Then
                    .PurchaseValueTextBox_Label.Caption = "Purchased Units Value: *"
                Else
                    .PurchaseValueTextBox_Label.Caption = "Purchased Units Value: "
                End If

                If .TaxPFICSaleID IsNot Nothing Then .MarkToMarket_IsNotNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxPFICSale.Fields.MarkToMarket_IsNotNo, True)
                If .TaxPFICSaleID Is Nothing AndAlso .TaxPFICID IsNot Nothing Then .MarkToMarket_IsNotNo = RENNONOR.DataLayer.TaxPFIC_SimpleList.Get(.TaxPFICID, Nothing, False).GetSingleValue(Of Boolean)(DAL.Silos.TaxPFIC_SimpleList.Fields.MarkToMarket_IsNotNo, True)

                If .TaxPFICSaleID IsNot Nothing Then .TaxReturnStatusID_IsFinal = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.TaxPFICSale.Fields.TaxReturnStatusID_IsFinal, True)
                If .TaxPFICSaleID Is Nothing AndAlso .TaxPFICID IsNot Nothing Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxPFIC_SimpleList.Get(.TaxPFICID, Nothing, False).GetSingleValue(Of Boolean)(DAL.Silos.TaxPFIC_SimpleList.Fields.TaxReturnStatusID_IsFinal, True)

                If .TaxPFICSaleID IsNot Nothing Then .TaxPFICFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.TaxPFICSale.Fields.TaxPFICFullName, True)
                If .TaxPFICSaleID Is Nothing AndAlso .TaxPFICID IsNot Nothing Then .TaxPFICFullNameTextBox.Value = RENNONOR.DataLayer.TaxPFIC_SimpleList.Get(.TaxPFICID, Nothing, False).GetSingleValue(Of String)(DAL.Silos.TaxPFIC_SimpleList.Fields.TaxPFICFullName, True)


                Finally
                    WFSV.IsSuppressEvents = False
                End Try
                ' Reached only when the fill completes without throwing; the early exit above also
                ' skips it.
                IsDirty = False

            End With

        End Sub


        ''' <summary>
        ''' Stores the date shown now as the picker's initial value, so it must run after
        ''' RefreshControls has loaded the date.
        ''' </summary>
        Public Sub SetControlInitialValues()

            With _cfg.Fields

                .SaleDateDatePicker.InitialValue = .SaleDateDatePicker.Value

            End With

        End Sub


        ''' <summary>
        ''' Empty values pass. Each of the three values is checked against its control's MinValue,
        ''' and every failure goes into one message box. For example, a sale value of -1 with a
        ''' minimum of 0 adds one line, and the function returns False.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            With _cfg.Fields

                Dim errorMsgs As New List(Of String)

                If .PurchaseValueTextBox.Value IsNot Nothing AndAlso .PurchaseValueTextBox.Value < .PurchaseValueTextBox.MinValue Then errorMsgs.Add($"* Purchased Units Value is less than the minimum value ({ .PurchaseValueTextBox.MinValue})")
                If .SaleNoOfUnitsTextBox.Value IsNot Nothing AndAlso .SaleNoOfUnitsTextBox.Value < .SaleNoOfUnitsTextBox.MinValue Then errorMsgs.Add($"* Units Sold is less than the minimum value ({ .SaleNoOfUnitsTextBox.MinValue})")
                If .SaleValueTextBox.Value IsNot Nothing AndAlso .SaleValueTextBox.Value < .SaleValueTextBox.MinValue Then errorMsgs.Add($"* Sold Units Value is less than the minimum value ({ .SaleValueTextBox.MinValue})")

                If errorMsgs.Count > 0 Then MessageBoxHelper.ShowOK((String.Join(vbNewLine, errorMsgs)))

                Return errorMsgs.Count = 0

            End With

        End Function

        ''' <summary>
        ''' A Nothing sale ID is passed for a new sale. On success the returned value becomes the
        ''' sale ID used by later saves and deletes. On failure only non-validation errors are
        ''' logged, but the user message is always shown. The row-version flag is copied from the
        ''' result either way.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields

                Dim res = RENNONOR.DataLayer.TaxPFICSale.Save(.TaxPFICSaleID, .TaxPFICID, .PurchaseValueTextBox.Value, .SaleDateDatePicker.Value, .SaleNoOfUnitsTextBox.Value, .SaleValueTextBox.Value, .SoldInFullYNAnswerIDComboBox.SelectedValue)
                If res.Success Then
                    .TaxPFICSaleID = res.ReturnValue
                    IsDirty = False
                Else
                    If res.IsNotValidation Then MainForm.LogScreenProcResultError(res)
                    MessageBoxHelper.ShowOK(res.UserErrorMessage)
                End If
                _cfg.HasRowVersionValidation = res.HasRowVersionValidation
                Return res.Success

            End With

        End Function

        Public Function Delete() As Boolean

            ' Failures are logged and shown as in Main_Save. On success, IsDirty and the sale ID
            ' are left as they were.
            Dim res = RENNONOR.DataLayer.TaxPFICSale.Delete(_cfg.Fields.TaxPFICSaleID)
            If res.Success Then
                Return True
            Else
                If res.IsNotValidation Then MainForm.LogScreenProcResultError(res)
                MessageBoxHelper.ShowOK(res.UserErrorMessage)
                Return False
            End If

        End Function

    End Class

End Namespace
