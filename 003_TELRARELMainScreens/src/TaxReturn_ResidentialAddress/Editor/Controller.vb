Namespace TaxReturn_ResidentialAddress.Editor
''' <summary>
''' Connects field events to BusinessLogic handlers. It must be constructed after config.Fields and
''' config.BusinessLogic exist. Every construction adds another full set of subscriptions.
''' </summary>
Public Class Controller
    ''' <summary>
    ''' Routes every editor control's click, selection or text event on config.Fields to the
    ''' matching handler on config.BusinessLogic, so user actions on the residential address form
    ''' run that logic.
    ''' </summary>
    Public Sub New(config As Configuration)

        With config

            ' Each AddressOf binds to the BusinessLogic object present now, so assigning a new
            ' object to config.BusinessLogic later leaves these events calling the old one.
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            ' The three combo boxes react to SelectedValueChanged rather than a click, so a value
            ' set from code also reaches the handler.
            AddHandler .Fields.ResidenceTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ResidenceTypeIDComboBox_SelectedValueChanged
            ' Text boxes use TextChanged, so their handlers run on each edit, not once when
            ' editing ends.
            AddHandler .Fields.ResidentialApartmentNoTextBox.TextChanged, AddressOf .BusinessLogic.ResidentialApartmentNoTextBox_TextChanged
            AddHandler .Fields.ResidentialCountryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ResidentialCountryIDComboBox_SelectedValueChanged
            AddHandler .Fields.ResidentialCountyTextBox.TextChanged, AddressOf .BusinessLogic.ResidentialCountyTextBox_TextChanged
            AddHandler .Fields.ResidentialPostCodeTextBox.TextChanged, AddressOf .BusinessLogic.ResidentialPostCodeTextBox_TextChanged
            AddHandler .Fields.ResidentialStreetAddressTextBox.TextChanged, AddressOf .BusinessLogic.ResidentialStreetAddressTextBox_TextChanged
            AddHandler .Fields.ResidentialTownTextBox.TextChanged, AddressOf .BusinessLogic.ResidentialTownTextBox_TextChanged
            AddHandler .Fields.ResidentialUSStateIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ResidentialUSStateIDComboBox_SelectedValueChanged

        End With
    End Sub
End Class
End Namespace
