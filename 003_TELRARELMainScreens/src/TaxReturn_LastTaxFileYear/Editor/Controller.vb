' Connects the save and cancel buttons and the three input controls to their BusinessLogic
' handlers. The constructor reads config.Fields and config.BusinessLogic, so both must already
' exist, and Initialise creates them first.
Imports RalnoRo.WinForms.Controls.Lookups

#Disable Warning IDE1006 ' Naming Styles
Namespace TaxReturn_LastTaxFileYear.Editor
Public Class Controller

    Public Sub New(ByVal config As Configuration)

        With config

            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.LastTaxFileYearTextTextBox.TextChanged, AddressOf .BusinessLogic.LastTaxFileYearTextTextBox_TextChanged
            AddHandler .Fields.LastTaxFileYearTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LastTaxFileYearTypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.TaxFileByIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxFileByIDComboBox_SelectedValueChanged
        End With

    End Sub

End Class
End Namespace
#Enable Warning IDE1006 ' Naming Styles
