' Connects the editor's controls to its business logic: the constructor subscribes the Save and
' Close button clicks and the two combo boxes' SelectedValueChanged events to handlers on the
' configuration's BusinessLogic object.
Namespace TaxReturn_USPartnership.Editor

  Public Class Controller

#Region "Constructor"

    Public Sub New(ByVal config As Configuration)

      With config

        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        AddHandler .Fields.USPartnershipScheduleK1AvailabilityTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USPartnershipScheduleK1AvailabilityTypeIDComboBox_SelectedValueChanged

        AddHandler .Fields.USPartnershipYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USPartnershipYNAnswerIDComboBox_SelectedValueChanged

      End With

    End Sub

#End Region

  End Class

End Namespace
