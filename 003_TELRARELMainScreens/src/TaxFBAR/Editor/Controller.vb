' Connects an editor's controls to their handlers: the constructor takes a configuration that
' supplies a set of form controls and a business-logic object. It subscribes each control's click,
' text, selection or date event to a matching method on that object. After that, user actions on
' the controls call the business logic directly, and this class keeps no reference to the
' configuration. Nothing is unsubscribed, so the controls keep the business-logic object reachable
' for as long as they live.
Namespace TaxFBAR.Editor

    ''' <summary>
    ''' Holds no fields, so an instance can be discarded once built without undoing any of the
    ''' wiring.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Calling this twice with the same configuration attaches every handler twice, so each
        ''' user action then runs its handler twice. If config, Fields or BusinessLogic is Nothing,
        ''' a NullReferenceException stops construction partway, and the earlier subscriptions stay
        ''' attached.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            ' Connect to bound object
            With config

                ' Attach button click handlers
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                ' AddressOf binds to the BusinessLogic instance present at this moment, so
                ' assigning a different object to config.BusinessLogic later does not redirect
                ' these delegates.
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_EditAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITADDRESSBUTTON_Click


                ' CType throws InvalidCastException if the field does not hold a MaskedTextBox(Of
                ' Decimal), which aborts the constructor with the button handlers already
                ' attached. The subscription goes through that type's TextChanged event.
                AddHandler CType(.Fields.AccountCashAmtTextBox, RalnoRo.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.AccountCashAmtTextBox_TextChanged
                ' SelectedValueChanged fires whenever the selected value changes, including when
                ' code sets it or the data source is rebound, not only on user selection.
                AddHandler .Fields.AccountCurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AccountCurrencyIDComboBox_SelectedValueChanged
                AddHandler .Fields.AccountHoldsYearEndCashYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AccountHoldsYearEndCashYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.AccountIncludesSharesYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AccountIncludesSharesYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.AccountOwnershipTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AccountOwnershipTypeIDComboBox_SelectedValueChanged
                ' TextChanged fires on each edit, so typing three characters calls the handler
                ' three times, and assigning Text from code also triggers it.
                AddHandler .Fields.AccountRefTextBox.TextChanged, AddressOf .BusinessLogic.AccountRefTextBox_TextChanged

                AddHandler .Fields.BankNameTextBox.TextChanged, AddressOf .BusinessLogic.BankNameTextBox_TextChanged

                AddHandler .Fields.CanadianRESPThresholdYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CanadianRESPThresholdYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.CanadianTFSATypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CanadianTFSATypeIDComboBox_SelectedValueChanged
                ' The same cast rule applies to date pickers: a control of another type throws
                ' InvalidCastException here, before the remaining handlers are attached.
                AddHandler CType(.Fields.CloseDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).ValueChanged, AddressOf .BusinessLogic.CloseDateDatePicker_ValueChanged
                AddHandler .Fields.ClosedThisYearYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClosedThisYearYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.CountryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CountryIDComboBox_SelectedValueChanged

                AddHandler .Fields.EarntInterestIncomeYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.EarntInterestIncomeYNAnswerIDComboBox_SelectedValueChanged

                ' There are three masked decimal boxes in total, each cast on its own, and each
                ' gets its own handler.
                AddHandler CType(.Fields.HighestPeakBalanceTextBox, RalnoRo.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.HighestPeakBalanceTextBox_TextChanged

                AddHandler .Fields.JointAccountHolderRelationshipTextTextBox.TextChanged, AddressOf .BusinessLogic.JointAccountHolderRelationshipTextTextBox_TextChanged
                AddHandler .Fields.JointAccountHolderTextTextBox.TextChanged, AddressOf .BusinessLogic.JointAccountHolderTextTextBox_TextChanged

                AddHandler .Fields.LifeInsuranceTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LifeInsuranceTypeIDComboBox_SelectedValueChanged

                AddHandler CType(.Fields.OpenDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).ValueChanged, AddressOf .BusinessLogic.OpenDateDatePicker_ValueChanged
                AddHandler .Fields.OpenedThisYearYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OpenedThisYearYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.OtherAccountCriteriaYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OtherAccountCriteriaYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.OtherAccountMedicalYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OtherAccountMedicalYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.OtherFBARAccountTypeNameTextBox.TextChanged, AddressOf .BusinessLogic.OtherFBARAccountTypeNameTextBox_TextChanged

                AddHandler .Fields.PensionContributionTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PensionContributionTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.PensionTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PensionTypeIDComboBox_SelectedValueChanged

                AddHandler .Fields.SignatureAuthorityFirstNameTextBox.TextChanged, AddressOf .BusinessLogic.SignatureAuthorityFirstNameTextBox_TextChanged
                AddHandler .Fields.SignatureAuthorityNameTextBox.TextChanged, AddressOf .BusinessLogic.SignatureAuthorityNameTextBox_TextChanged
                AddHandler .Fields.SignatureAuthorityRefTextBox.TextChanged, AddressOf .BusinessLogic.SignatureAuthorityRefTextBox_TextChanged
                AddHandler .Fields.SignatureAuthorityRefTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SignatureAuthorityRefTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.SignatureAuthorityRelationshipTextTextBox.TextChanged, AddressOf .BusinessLogic.SignatureAuthorityRelationshipTextTextBox_TextChanged
                AddHandler .Fields.SIPCriteriaYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SIPCriteriaYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.SIPTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SIPTypeIDComboBox_SelectedValueChanged

                AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged

                AddHandler .Fields.UKCashISAYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.UKCashISAYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.UKContractBasedGroupPensionYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.UKContractBasedGroupPensionYNAnswerIDComboBox_SelectedValueChanged

                AddHandler CType(.Fields.YearEndBalanceTextBox, RalnoRo.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.YearEndBalanceTextBox_TextChanged

                AddHandler .Fields.FBARAccountTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FBARAccountTypeIDComboBox_SelectedValueChanged

                ' To add a control, it needs a member on Fields and a handler on BusinessLogic
                ' whose signature fits the event's delegate, or this constructor will not compile.
                AddHandler .Fields.TaxPreferredSavingsAccountTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxPreferredSavingsAccountTypeIDComboBox_SelectedValueChanged

            End With

        End Sub

    End Class

End Namespace
