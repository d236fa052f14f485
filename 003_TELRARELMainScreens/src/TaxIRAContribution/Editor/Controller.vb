' Wires the editor's buttons, amount box and both combo boxes to their BusinessLogic handlers,
' once, in the constructor. Configuration must build Fields and BusinessLogic before creating
' this.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Buttons
Imports TELRAREL.Common.DAL

Namespace TaxIRAContribution.Editor


Public Class Controller

  Public Sub New(config As Configuration)

    With config
      AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

      ' The cast to MaskedTextBox(Of Decimal) gives access to its TextChanged event.
      AddHandler DirectCast(.Fields.ContributionAmtTextBox, RalnoRo.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.ContributionAmtTextBox_TextChanged
      AddHandler .Fields.IRATypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.IRATypeIDComboBox_SelectedValueChanged
      AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged
    End With

  End Sub


End Class
End Namespace
