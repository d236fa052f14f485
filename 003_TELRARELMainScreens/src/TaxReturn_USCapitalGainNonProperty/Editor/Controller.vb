' Wires the save button, cancel button and yes/no combo box events to their handlers in the
' business logic. Configuration must build Fields and BusinessLogic before this runs.
Option Strict On
Option Explicit On
Option Infer Off


Namespace TaxReturn_USCapitalGainNonProperty.Editor

  Public Class Controller


    Public Sub New(config As Configuration)

      With config

        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.USCapitalGainNonPropertyYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USCapitalGainNonPropertyYNAnswerIDComboBox_SelectedValueChanged


      End With

    End Sub

  End Class
End Namespace
