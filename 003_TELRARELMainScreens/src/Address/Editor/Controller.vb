' Connects the address editor's controls to BusinessLogic handlers. The constructor subscribes the
' four buttons' Click events and the field controls' SelectedValueChanged and TextChanged events.
' It keeps no reference to the configuration. It needs Fields and BusinessLogic to be built
' already, and Initialise creates it after both.
Namespace Address.Editor

    Public Class Controller

        ''' <summary>
        ''' Handlers are added on each constructor call and none are removed here.
        ''' </summary>
        Public Sub New(config As Configuration)

            With config
                'Controls that raise Click events
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_ExtPostcodeMapButton.Click, AddressOf .BusinessLogic.Main_ExtPostcodeMapButton_Click


                'Controls that raise Validation events
                AddHandler .Fields.CountryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CountryIDComboBox_SelectedValueChanged
                AddHandler .Fields.CountyTextBox.TextChanged, AddressOf .BusinessLogic.CountyTextBox_TextChanged
                AddHandler .Fields.PostCodeTextBox.TextChanged, AddressOf .BusinessLogic.PostCodeTextBox_TextChanged
                AddHandler .Fields.StreetAddressTextBox.TextChanged, AddressOf .BusinessLogic.StreetAddressTextBox_TextChanged
                AddHandler .Fields.TownTextBox.TextChanged, AddressOf .BusinessLogic.TownTextBox_TextChanged
                AddHandler .Fields.USStateIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USStateIDComboBox_SelectedValueChanged

            End With
        End Sub

    End Class

End Namespace
