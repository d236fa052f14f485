' Connects the editor's buttons, amount text box and combo boxes to their handlers in
' BusinessLogic when it is constructed. It reads both Fields and BusinessLogic from the
' configuration, so it must be created after both exist.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports TELRAREL.Main.Screens.TaxDependentExpense.Editor

Namespace TaxDependentExpense.Editor
Public Class Controller

#Region "New"
   ''' <summary>
   ''' Handlers are only added here, never removed, so a second Controller built on the same fields
   ''' would attach each one twice.
   ''' </summary>
   Public Sub New(config As Configuration)
      With config

         AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
         AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
         AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

         'some tax dependent expense specific events

         AddHandler CType(.Fields.ExpenseAmtTextBox, MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.ExpenseAmtTextBox_TextChanged

         AddHandler .Fields.TaxDependentIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxDependentIDComboBox_SelectedValueChanged

         AddHandler .Fields.TaxDependentProviderIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxDependentProviderIDComboBox_SelectedValueChanged

         AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged

      End With
   End Sub
#End Region

End Class
End Namespace
