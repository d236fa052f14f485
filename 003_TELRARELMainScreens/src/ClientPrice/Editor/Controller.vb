' Connects control events on the editor's Fields to BusinessLogic handlers when a Controller is
' constructed; Configuration.Initialise does this once, after Fields and BusinessLogic exist. No
' handlers are removed here.
Namespace ClientPrice.Editor

   Public Class Controller

      Public Sub New(config As Configuration)
         With config

            '-Buttons----------------------------------------

            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            ' Save, delete and cancel clicks each go to a separate BusinessLogic handler.
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            '-TextBoxes-------------------------------------
            AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged
            AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click
            AddHandler .Fields.ClientPriceTextBox.TextChanged, AddressOf .BusinessLogic.ClientPriceTextBox_TextChanged
            ' Price and quantity boxes get two handlers: TextChanged fires on every edit, and
            ' Validated fires after the box passes validation when focus leaves it.
            AddHandler .Fields.ClientPriceTextBox.Validated, AddressOf .BusinessLogic.ClientPriceTextBox_Validated
            AddHandler .Fields.FormQtyTextBox.TextChanged, AddressOf .BusinessLogic.FormQtyTextBox_TextChanged
            AddHandler .Fields.FormQtyTextBox.Validated, AddressOf .BusinessLogic.FormQtyTextBox_Validated

            '-ComboBoxes------------------------------------
            AddHandler .Fields.ProjectComplexityIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectComplexityIDComboBox_SelectedValueChanged
            AddHandler .Fields.ProjectTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectTypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.TaxYearFromComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxYearFromComboBox_SelectedValueChanged
            AddHandler .Fields.TaxYearToComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxYearToComboBox_SelectedValueChanged
            AddHandler .Fields.EngagementLetterIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.EngagementLetterIDComboBox_SelectedValueChanged

         End With

      End Sub

   End Class

End Namespace
