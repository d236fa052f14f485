' Wires every visible control event of the editor to its matching handler on the screen's
' BusinessLogic object. The wiring happens once, in the constructor, and no handler is removed in
' this code.
Option Strict On
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Base


Namespace TaxReturn_Start.Editor
Public Class Controller
  ''' <summary>
  ''' Expects config.Fields and config.BusinessLogic to exist already, which
  ''' Configuration.Initialise guarantees by creating them first. Constructing a second Controller
  ''' on the same configuration would attach every handler twice.
  ''' </summary>
  Public Sub New(config As Configuration)
    With config
      ' The Cancel button is wired to CancelButton_Click, so the handler name does not match the
      ' field name.
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged
      AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click
      AddHandler .Fields.CompositeValidateSocialSecurityNoTextBox.TextChanged, AddressOf .BusinessLogic.CompositeValidateSocialSecurityNoTextBox_TextChanged
      AddHandler .Fields.ConsentYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsentYNAnswerIDComboBox_SelectedValueChanged
      AddHandler .Fields.CopyFromYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CopyFromYNAnswerIDComboBox_SelectedValueChanged
      AddHandler .Fields.CountryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CountryIDComboBox_SelectedValueChanged
      AddHandler .Fields.ProformaYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProformaYNAnswerIDComboBox_SelectedValueChanged
      AddHandler .Fields.ValidateBirthDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ValidateBirthDateDatePicker_ValueChanged
      AddHandler .Fields.FromTaxReturnIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FromTaxReturnIDComboBox_SelectedValueChanged
      AddHandler .Fields.TaxYearComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxYearComboBox_SelectedValueChanged
    End With
  End Sub

End Class
End Namespace
