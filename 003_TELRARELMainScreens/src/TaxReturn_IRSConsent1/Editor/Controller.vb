' Connects the editor's controls to their handlers: given a Configuration, it subscribes the save
' and close buttons, the two name boxes and the consent combo box to matching methods on that
' configuration's BusinessLogic object.
#Region "Usings"
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
#End Region


Namespace TaxReturn_IRSConsent1.Editor

    Public Class Controller


#Region "Constructor"
        ''' <summary>
        ''' Handlers are attached here once and never removed, so config.Fields and
        ''' config.BusinessLogic must already exist when the controller is built.
        ''' </summary>
        Public Sub New(config As Configuration)
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42106 ' Function doesn't return a value on all code paths
            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.IRSConsent1FirstNameTextBox.TextChanged, AddressOf .BusinessLogic.IRSConsent1FirstNameTextBox_TextChanged
                AddHandler .Fields.IRSConsent1LastNameTextBox.TextChanged, AddressOf .BusinessLogic.IRSConsent1LastNameTextBox_TextChanged
                AddHandler .Fields.IRSConsent1YNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.IRSConsent1YNAnswerIDComboBox_SelectedValueChanged
            End With
        End Sub
#End Region

    End Class
End Namespace
