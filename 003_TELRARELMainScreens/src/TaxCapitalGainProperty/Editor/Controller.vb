' Connects an editor form's controls to their event handlers: the constructor takes controls from
' the configuration's Fields and methods from its BusinessLogic, and subscribes each method to one
' control event. The class keeps no state of its own. Once it is constructed, user actions on the
' controls go straight to the BusinessLogic methods.
Imports RalnoRo.WinForms.Enums
Imports TELRAREL.Common.Database
Imports System.ComponentModel

Namespace TaxCapitalGainProperty.Editor
    ''' <summary>
    ''' The event subscriptions keep the BusinessLogic instance reachable for as long as the
    ''' controls live, because each delegate holds a reference to that instance.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' config must not be Nothing and its Fields and BusinessLogic must already be set, or the
        ''' first AddHandler throws a NullReferenceException. Each call adds a fresh set of
        ''' subscriptions, so two controllers built over the same configuration make every handler
        ''' run twice per event.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            ' AddressOf binds each delegate to the BusinessLogic instance that exists at this
            ' moment, so replacing config.BusinessLogic later does not redirect these events.
            With config

                'Handlers 
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                ' Button clicks go to BusinessLogic click handlers, and the wiring below reacts to
                ' edits of individual fields.
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_EditPropertyAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITPROPERTYADDRESSBUTTON_Click

                ' Combo boxes are wired on SelectedValueChanged, so the handlers also run when the
                ' selection is changed from code, not only by the user.
                AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
                AddHandler .Fields.EverRentedYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.EverRentedYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.HomeExclusionYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HomeExclusionYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.IsOwned2YearsCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsOwned2YearsCheckBox_ToggleStateChanged
                ' ValueChanged fires on every change to the picker's value, including while the
                ' user is still editing it.
                AddHandler .Fields.MortgageLastNegotiatedDateDatePicker.ValueChanged, AddressOf .BusinessLogic.MortgageLastNegotiatedDateDatePicker_ValueChanged
                AddHandler .Fields.MortgageOriginationDateDatePicker.ValueChanged, AddressOf .BusinessLogic.MortgageOriginationDateDatePicker_ValueChanged
                AddHandler .Fields.NoOfRentalDaysTextBox.TextChanged, AddressOf .BusinessLogic.NoOfRentalDaysTextBox_TextChanged
                AddHandler .Fields.OtherSaleYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OtherSaleYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.PrimaryResidenceYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PrimaryResidenceYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.PropertyImprovementYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PropertyImprovementYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.PurchaseDateDatePicker.ValueChanged, AddressOf .BusinessLogic.PurchaseDateDatePicker_ValueChanged
                ' Validated fires only after the picker loses focus and passes validation, so this
                ' handler sees the settled date rather than intermediate values.
                AddHandler .Fields.PurchaseDateDatePicker.Validated, AddressOf .BusinessLogic.PurchaseDateDatePicker_Validated

                AddHandler .Fields.PurchasePriceTextBox.TextChanged, AddressOf .BusinessLogic.PurchasePriceTextBox_TextChanged
                AddHandler .Fields.SaleDateDatePicker.ValueChanged, AddressOf .BusinessLogic.SaleDateDatePicker_ValueChanged
                AddHandler .Fields.SaleDateDatePicker.Validated, AddressOf .BusinessLogic.SaleDateDatePicker_Validated
                AddHandler .Fields.SaleExpenseAmtTextBox.TextChanged, AddressOf .BusinessLogic.SaleExpenseAmtTextBox_TextChanged
                ' This uses the same pairing as the date pickers: TextChanged runs on every
                ' keystroke, and Validated runs once the user leaves the box with valid input.
                AddHandler .Fields.SaleExpenseAmtTextBox.Validated, AddressOf .BusinessLogic.SaleExpenseAmtTextBox_Validated
                AddHandler .Fields.SaleExpenseTextTextBox.TextChanged, AddressOf .BusinessLogic.SaleExpenseTextTextBox_TextChanged
                AddHandler .Fields.SalePriceTextBox.TextChanged, AddressOf .BusinessLogic.SalePriceTextBox_TextChanged
                AddHandler .Fields.SettlementAmtTextBox.TextChanged, AddressOf .BusinessLogic.SettlementAmtTextBox_TextChanged
                AddHandler .Fields.SettlementCurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SettlementCurrencyIDComboBox_SelectedValueChanged
                AddHandler .Fields.SettlementDateDatePicker.ValueChanged, AddressOf .BusinessLogic.SettlementDateDatePicker_ValueChanged
                AddHandler .Fields.SettlementYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SettlementYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged

            End With
        End Sub
    End Class
End Namespace
