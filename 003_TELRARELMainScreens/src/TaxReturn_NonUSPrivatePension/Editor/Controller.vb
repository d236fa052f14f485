' Connects the save and close buttons and the two input controls held in Fields to handlers on the
' configuration's BusinessLogic, so user actions reach that logic.
Namespace TaxReturn_NonUSPrivatePension.Editor

    Public Class Controller

#Region "Constructors"

        Public Sub New(config As Configuration)

            With config
                ' The controls must already exist when this runs, or AddHandler fails on Nothing.
                ' Each Controller built on the same configuration adds another subscription.
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.NonUSPrivatePensionNotesTextBox.TextChanged, AddressOf .BusinessLogic.NonUSPrivatePensionNotesTextBox_TextChanged
                AddHandler .Fields.NonUSPrivatePensionYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSPrivatePensionYNAnswerIDComboBox_SelectedValueChanged

            End With

        End Sub

#End Region

    End Class

End Namespace
