Namespace Client.Details
''' <summary>
''' Only attaches handlers and holds no state. Each New adds another set, so creating a second
''' Controller for the same Configuration makes every event run its handler twice.
''' </summary>
Public Class Controller
    ' ----------------------------------------------------------------------------------
    ' Connects the Business Logic to the Various Controls
    ' ----------------------------------------------------------------------------------
    Public Sub New(config As Configuration)
        ' config.Fields and config.BusinessLogic must already be created, since every handler
        ' binds a BusinessLogic method to a Fields control.
        With config
            ' Navigation Events
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

            ' Button Events
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            ' Handler names need not match control names, as here where MainCancelButton goes to
            ' CancelButton_Click, so trace the wiring in this list rather than by name.
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            ' AddressOf .BusinessLogic reads the BusinessLogic instance at this moment, so each
            ' delegate stays bound to the object present at construction; assigning a different
            ' BusinessLogic to config later does not redirect any of these events.
            AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MarkAsReadyToSendToCCHButton.Click, AddressOf .BusinessLogic.MarkAsReadyToSendToCCHButton_Click
            AddHandler .Fields.AddProjectButton.Click, AddressOf .BusinessLogic.ADDPROJECTBUTTON_Click
            ' Handlers attach to the control objects held in Fields right now, so a control
            ' replaced in Fields afterwards receives no handler.
            AddHandler .Fields.Main_EditTaxReturnButton.Click, AddressOf .BusinessLogic.MAIN_EDITTAXRETURNBUTTON_Click

            ' Data Changed Events
            AddHandler .Fields.AdminUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AdminUIDComboBox_SelectedValueChanged
            ' SelectedValueChanged runs on every change of the selected value, whether the user or
            ' code makes it, so these handlers also run while values are being loaded into the
            ' combo boxes.
            AddHandler .Fields.AffiliationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AffiliationIDComboBox_SelectedValueChanged
            ' TextChanged runs for each change to the text, so typing a ten-character reference
            ' calls the handler ten times.
            AddHandler .Fields.ClientRefTextBox.TextChanged, AddressOf .BusinessLogic.ClientRefTextBox_TextChanged
            AddHandler .Fields.CompositeEmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.CompositeEmailAddressTextBox_TextChanged
            AddHandler .Fields.CompositeSocialSecurityNoTextBox.TextChanged, AddressOf .BusinessLogic.CompositeSocialSecurityNoTextBox_TextChanged
            AddHandler .Fields.CurrentCountryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrentCountryIDComboBox_SelectedValueChanged
            AddHandler .Fields.FirstNameTextBox.TextChanged, AddressOf .BusinessLogic.FirstNameTextBox_TextChanged
            ' Check boxes use ToggleStateChanged, so the handler runs after the state has changed,
            ' whatever changed it.
            AddHandler .Fields.HasTaxReturnReminderCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasTaxReturnReminderCheckBox_ToggleStateChanged
            AddHandler .Fields.HasTwoFactorCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasTwoFactorCheckBox_ToggleStateChanged
            AddHandler .Fields.HasUserCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasUserCheckBox_ToggleStateChanged
            AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
            AddHandler .Fields.LastNameTextBox.TextChanged, AddressOf .BusinessLogic.LastNameTextBox_TextChanged
            AddHandler .Fields.MiddleNameTextBox.TextChanged, AddressOf .BusinessLogic.MiddleNameTextBox_TextChanged
            AddHandler .Fields.OfficeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OfficeIDComboBox_SelectedValueChanged
            AddHandler .Fields.PhoneCodeCountryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PhoneCodeCountryIDComboBox_SelectedValueChanged
            AddHandler .Fields.PhoneNoTextBox.TextChanged, AddressOf .BusinessLogic.PhoneNoTextBox_TextChanged
            AddHandler .Fields.SalesPersonUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SalesPersonUIDComboBox_SelectedValueChanged
            ' Nothing in this class removes these handlers, so the controls keep the BusinessLogic
            ' instance reachable for as long as they live.
            AddHandler .Fields.TaxContactUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxContactUIDComboBox_SelectedValueChanged
        End With
    End Sub
End Class
End Namespace
