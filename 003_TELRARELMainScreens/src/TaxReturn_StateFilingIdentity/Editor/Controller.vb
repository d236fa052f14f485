Namespace TaxReturn_StateFilingIdentity.Editor
''' <summary>
''' Connects control events on the editor to the BusinessLogic handlers.
''' </summary>
Public Class Controller

    ''' <summary>
    ''' Needs config.Fields and config.BusinessLogic already set. Every construction attaches one
    ''' more handler per event, so build it once per screen.
    ''' </summary>
    Public Sub New(config As Configuration)

        ' Subscribes BusinessLogic methods to the screen's controls, so every listed button click
        ' and field edit then runs straight through BusinessLogic. No handler is removed here, so
        ' the subscriptions last as long as the controls do.
        With config

            ' Save and cancel are the only Click subscriptions; the cancel button maps to
            ' CancelButton_Click, which has no Main prefix.
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            ' Each identity field gets its own handler, so BusinessLogic knows which field changed
            ' from the method that runs.
            AddHandler .Fields.IdentityExpiryDateDatePicker.ValueChanged, AddressOf .BusinessLogic.IdentityExpiryDateDatePicker_ValueChanged
            AddHandler .Fields.IdentityIssueDateDatePicker.ValueChanged, AddressOf .BusinessLogic.IdentityIssueDateDatePicker_ValueChanged
            AddHandler .Fields.IdentityIssuingUSStateIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.IdentityIssuingUSStateIDComboBox_SelectedValueChanged
            AddHandler .Fields.IdentityNoTextBox.TextChanged, AddressOf .BusinessLogic.IdentityNoTextBox_TextChanged
            AddHandler .Fields.IdentityTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.IdentityTypeIDComboBox_SelectedValueChanged
            ' The spouse group mirrors the primary filer's group control for control; a new
            ' identity field needs a matching pair of lines here.
            AddHandler .Fields.SpouseIdentityExpiryDateDatePicker.ValueChanged, AddressOf .BusinessLogic.SpouseIdentityExpiryDateDatePicker_ValueChanged
            AddHandler .Fields.SpouseIdentityIssueDateDatePicker.ValueChanged, AddressOf .BusinessLogic.SpouseIdentityIssueDateDatePicker_ValueChanged
            AddHandler .Fields.SpouseIdentityIssuingUSStateIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseIdentityIssuingUSStateIDComboBox_SelectedValueChanged
            AddHandler .Fields.SpouseIdentityNoTextBox.TextChanged, AddressOf .BusinessLogic.SpouseIdentityNoTextBox_TextChanged
            AddHandler .Fields.SpouseIdentityTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseIdentityTypeIDComboBox_SelectedValueChanged

        End With

    End Sub

End Class

End Namespace
