' Connects the editor's buttons, combo boxes and amount text boxes to their BusinessLogic
' handlers. All of the wiring happens in the constructor, and the class holds no state of its own.
' It needs Fields and BusinessLogic to exist already, which Configuration.Initialise ensures by
' creating the Controller after them.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace TaxReturn_IRSStimulusPayment.Editor
Public Class Controller

#Region " Constructors "

    ''' <summary>
    ''' Each construction adds another set of handlers; Configuration keeps a single instance, so
    ''' the handlers are wired once per configuration.
    ''' </summary>
    Public Sub New(config As Configuration)
        With config
            ' The cancel button's click goes to CancelButton_Click, and each value or text change
            ' goes to the handler with the same field name.
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.IRSNotice1444YNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.IRSNotice1444YNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.IRSStimulus2ndPaymentAmtTextBox.TextChanged, AddressOf .BusinessLogic.IRSStimulus2ndPaymentAmtTextBox_TextChanged
            AddHandler .Fields.IRSStimulus2ndPaymentYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.IRSStimulus2ndPaymentYNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.IRSStimulus3rdPaymentAmtTextBox.TextChanged, AddressOf .BusinessLogic.IRSStimulus3rdPaymentAmtTextBox_TextChanged
            AddHandler .Fields.IRSStimulus3rdPaymentYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.IRSStimulus3rdPaymentYNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.IRSStimulusPaymentAmtTextBox.TextChanged, AddressOf .BusinessLogic.IRSStimulusPaymentAmtTextBox_TextChanged
            AddHandler .Fields.IRSStimulusPaymentYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.IRSStimulusPaymentYNAnswerIDComboBox_SelectedValueChanged
        End With
    End Sub

#End Region

End Class
End Namespace
