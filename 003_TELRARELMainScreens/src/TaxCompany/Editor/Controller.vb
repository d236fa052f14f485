' Connects the editor's controls to BusinessLogic handlers. The constructor subscribes the Delete,
' Save and Cancel button clicks, text changes in the company name box, and each combo box's
' selected-value change. The class holds no state of its own. It reads Fields and BusinessLogic
' through the configuration, so Configuration.Initialise must create both before it, which it
' does.
Option Explicit On
Option Infer Off
Option Strict On

Namespace TaxCompany.Editor
    Public Class Controller

        ''' <summary>
        ''' Handlers are only added here, never removed, so they stay attached for the life of the
        ''' controls. Building a second Controller on the same Fields would make each event fire its
        ''' handler twice.
        ''' </summary>
        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.CompanyNameTextBox.TextChanged, AddressOf .BusinessLogic.CompanyNameTextBox_TextChanged
                AddHandler .Fields.CompanyQuestionnaireYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CompanyQuestionnaireYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.CompleteBeforeApril15YNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CompleteBeforeApril15YNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.ContinueToFileYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ContinueToFileYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.CountryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CountryIDComboBox_SelectedValueChanged
                AddHandler .Fields.ExtensionYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ExtensionYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.Form5471FiledTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Form5471FiledTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.Ownership100PercentYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Ownership100PercentYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.TreatAsFDEYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TreatAsFDEYNAnswerIDComboBox_SelectedValueChanged
            End With
        End Sub

    End Class

End Namespace
