' Connects each interactive control in Fields to its handler in BusinessLogic when the controller
' is constructed. The Fields and BusinessLogic of the given configuration must already exist.
' Initialise creates the Controller only when it is absent, so repeated initialisation does not
' attach the handlers twice.
Imports TELRAREL.Common.Constants

Namespace ProjectAction.Editor
    '''<inheritdoc/>
    Public Class Controller
        '<exclude/>
        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.IsOverrideAddedByCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsOverrideAddedByCheckBox_ToggleStateChanged
                AddHandler .Fields.OverrideAddedByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OverrideAddedByUIDComboBox_SelectedValueChanged
                AddHandler .Fields.OverrideAddedDateTimeDateTimePicker.ValueChanged, AddressOf .BusinessLogic.OverrideAddedDateTimeDateTimePicker_ValueChanged
                AddHandler .Fields.WorkflowActionIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.WorkflowActionIDComboBox_SelectedValueChanged
                ' The selector's text edits and its button click go to separate handlers.
                AddHandler .Fields.AssignToUIDSelector.TextChanged, AddressOf .BusinessLogic.AssignToUIDSelector_TextChanged
                AddHandler .Fields.AssignToUIDSelector_Button.Click, AddressOf .BusinessLogic.AssignToUIDSelectorButton_Click
            End With
        End Sub
    End Class

End Namespace
