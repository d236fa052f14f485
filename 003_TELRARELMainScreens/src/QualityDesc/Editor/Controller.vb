Namespace QualityDesc.Editor

    ''' <summary>
    ''' Holds no state; the constructor only routes control events to the BusinessLogic object
    ''' carried by the same Configuration.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Handlers are attached once per Controller. Initialise creates only one Controller per
        ''' Configuration, so events never fire twice.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            ' Delegates bind to the Fields controls and BusinessLogic instance held by config at
            ' this moment, so replacing either on config later leaves these handlers on the old
            ' objects.
            With config
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                ' Each editable field reports changes to its own handler: text boxes through
                ' TextChanged, combo boxes through SelectedValueChanged.
                AddHandler .Fields.CommsQualityDescTextBox.TextChanged, AddressOf .BusinessLogic.CommsQualityDescTextBox_TextChanged
                AddHandler .Fields.JobTitleGroupIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobTitleGroupIDComboBox_SelectedValueChanged
                AddHandler .Fields.PaperQualityDescTextBox.TextChanged, AddressOf .BusinessLogic.PaperQualityDescTextBox_TextChanged
                AddHandler .Fields.TeamRoleIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamRoleIDComboBox_SelectedValueChanged
                AddHandler .Fields.WorkQualityDescTextBox.TextChanged, AddressOf .BusinessLogic.WorkQualityDescTextBox_TextChanged
            End With

        End Sub
    End Class
End Namespace
