' Subscribes the BusinessLogic handlers to the editor's Save and Cancel button clicks and to the
' change events of its amount text box and two combo boxes. It reads both config.Fields and
' config.BusinessLogic, so Configuration.Initialise creates it only after those exist.
Namespace TaxReturn_HSAContribution.Editor

    Public Class Controller

        Public Sub New(config As Configuration)

            With config

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.HSAContributionAmtTextBox.TextChanged, AddressOf .BusinessLogic.HSAContributionAmtTextBox_TextChanged
                AddHandler .Fields.HSAContributionYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HSAContributionYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.HSACoverageTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HSACoverageTypeIDComboBox_SelectedValueChanged

            End With


        End Sub

    End Class


End Namespace
