' Routes clicks and value changes from the PFIC editor's controls to matching handlers on the
' business-logic object. Both the controls and the handlers come from the single Configuration
' passed to the constructor. The controller keeps no reference to either afterwards and has no
' other members, so events flow from each control directly into its business-logic handler.
' Construct it once, after the configuration's Fields and BusinessLogic are both set.
Namespace TaxPFIC.Editor
Public Class Controller
   ''' <summary>
   ''' All subscriptions are made immediately, and none are ever detached here, so the handlers stay
   ''' attached for as long as the controls hold them. If config, its Fields or its BusinessLogic is
   ''' Nothing, the first AddHandler line throws a NullReferenceException and no handler is
   ''' attached. Calling this twice with the same configuration would attach each handler twice, so
   ''' each event would run it twice.
   ''' </summary>
   Public Sub New(ByVal config As Configuration)

      ' With evaluates config once. Each AddressOf binds its delegate to the BusinessLogic
      ' instance present at that moment, so replacing config.BusinessLogic later does not redirect
      ' events that are already wired.
      With config
         ' The command buttons are wired through Click. The controls below use the change event of
         ' their kind: TextChanged for text boxes, ValueChanged for date pickers and
         ' SelectedValueChanged for combo boxes.
         AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
         AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
         AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
         AddHandler .Fields.Main_EditAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITADDRESSBUTTON_Click
         ' Each field handler is named after its control. Adding an input to the editor therefore
         ' means adding a handler on the business logic and a matching line here; a control
         ' without a line here raises no handler at all.
         AddHandler .Fields.AccountRefTextBox.TextChanged, AddressOf .BusinessLogic.AccountRefTextBox_TextChanged
         AddHandler .Fields.AcquiredDateDatePicker.ValueChanged, AddressOf .BusinessLogic.AcquiredDateDatePicker_ValueChanged
         AddHandler .Fields.AdditionalNoOfUnitsTextBox.TextChanged, AddressOf .BusinessLogic.AdditionalNoOfUnitsTextBox_TextChanged
         AddHandler .Fields.AdditionalValueTextBox.TextChanged, AddressOf .BusinessLogic.AdditionalValueTextBox_TextChanged
         AddHandler .Fields.AdditionalYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AdditionalYNAnswerIDComboBox_SelectedValueChanged
         AddHandler .Fields.AdditionDateDatePicker.ValueChanged, AddressOf .BusinessLogic.AdditionDateDatePicker_ValueChanged
         AddHandler .Fields.CountryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CountryIDComboBox_SelectedValueChanged
         AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
         AddHandler .Fields.DistributionAmtTextBox.TextChanged, AddressOf .BusinessLogic.DistributionAmtTextBox_TextChanged
         AddHandler .Fields.DistributionDateDatePicker.ValueChanged, AddressOf .BusinessLogic.DistributionDateDatePicker_ValueChanged
         AddHandler .Fields.EndDateDatePicker.ValueChanged, AddressOf .BusinessLogic.EndDateDatePicker_ValueChanged
         AddHandler .Fields.EndOfYearValueTextBox.TextChanged, AddressOf .BusinessLogic.EndOfYearValueTextBox_TextChanged
         AddHandler .Fields.FirstYearAcquiredYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FirstYearAcquiredYNAnswerIDComboBox_SelectedValueChanged
         AddHandler .Fields.FirstYearFilingYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FirstYearFilingYNAnswerIDComboBox_SelectedValueChanged
         AddHandler .Fields.FirstYearTradedYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FirstYearTradedYNAnswerIDComboBox_SelectedValueChanged
         AddHandler .Fields.Form8621FiledYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Form8621FiledYNAnswerIDComboBox_SelectedValueChanged
         AddHandler .Fields.MarkToMarketYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MarkToMarketYNAnswerIDComboBox_SelectedValueChanged
         AddHandler .Fields.PastDistributionYear1AmtTextBox.TextChanged, AddressOf .BusinessLogic.PastDistributionYear1AmtTextBox_TextChanged
         AddHandler .Fields.PastDistributionYear2AmtTextBox.TextChanged, AddressOf .BusinessLogic.PastDistributionYear2AmtTextBox_TextChanged
         AddHandler .Fields.PastDistributionYear3AmtTextBox.TextChanged, AddressOf .BusinessLogic.PastDistributionYear3AmtTextBox_TextChanged
         AddHandler .Fields.PFICDescTextBox.TextChanged, AddressOf .BusinessLogic.PFICDescTextBox_TextChanged
         AddHandler .Fields.PFICNameTextBox.TextChanged, AddressOf .BusinessLogic.PFICNameTextBox_TextChanged
         AddHandler .Fields.QEFForeignPartnershipYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.QEFForeignPartnershipYNAnswerIDComboBox_SelectedValueChanged
         AddHandler .Fields.QEFYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.QEFYNAnswerIDComboBox_SelectedValueChanged
         AddHandler .Fields.SaleInCapitalGainYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SaleInCapitalGainYNAnswerIDComboBox_SelectedValueChanged
         AddHandler .Fields.SoldYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SoldYNAnswerIDComboBox_SelectedValueChanged
         AddHandler .Fields.StartDateDatePicker.ValueChanged, AddressOf .BusinessLogic.StartDateDatePicker_ValueChanged
         AddHandler .Fields.StartOfYearNoOfUnitsTextBox.TextChanged, AddressOf .BusinessLogic.StartOfYearNoOfUnitsTextBox_TextChanged
         AddHandler .Fields.StartOfYearValueTextBox.TextChanged, AddressOf .BusinessLogic.StartOfYearValueTextBox_TextChanged
         AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged
         AddHandler .Fields.UnreversedIinclusionYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.UnreversedIinclusionYNAnswerIDComboBox_SelectedValueChanged
      End With
   End Sub
End Class
End Namespace
