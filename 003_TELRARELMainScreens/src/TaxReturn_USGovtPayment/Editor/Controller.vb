' Connects the editor's Save, Close and answer combo-box events to their BusinessLogic handlers;
' Configuration.Initialise creates Fields and BusinessLogic before the Controller, so both exist
' here.
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids

Namespace TaxReturn_USGovtPayment.Editor
Public Class Controller

  Public Sub New(config As Configuration)
    With config
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.USGovtPaymentYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USGovtPaymentYNAnswerIDComboBox_SelectedValueChanged
    End With
  End Sub

End Class
End Namespace
