' Connects the editor's field controls to their handlers on the screen's BusinessLogic, so button
' clicks, text and date edits, combo box selections and one validation event all run business
' logic. Configuration.Initialise builds Fields and BusinessLogic before this Controller, which
' the constructor needs. It builds the Controller only when none exists yet, so each handler is
' attached once.
Imports TELRAREL.Main.Screens.TaxDependent.Editor
Imports RalnoRo.WinForms.Base
Namespace TaxDependent.Editor
''' <summary>
''' The screen specific class to control user interface events and data navigation
''' </summary>

Public Class Controller

#Region " Initialisation "

    ''' <summary>
    ''' Initialises the screen and assigns control events to screen methods
    ''' </summary>
    ''' <param name="config"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal config As Configuration)
        ' Each AddressOf binds to the BusinessLogic instance current at construction. Constructing
        ' a second Controller on the same Configuration would attach every handler again, so each
        ' event would run its handler twice.
        With config
            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            ' Date pickers raise ValueChanged, text boxes TextChanged and combo boxes
            ' SelectedValueChanged, so every edit reaches BusinessLogic as it happens rather than
            ' only on save.
            AddHandler .Fields.BirthDateDatePicker.ValueChanged, AddressOf .BusinessLogic.BirthDateDatePicker_ValueChanged
            AddHandler .Fields.CompositeSocialSecurityNoTextBox.TextChanged, AddressOf .BusinessLogic.CompositeSocialSecurityNoTextBox_TextChanged
            AddHandler .Fields.ContributionYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ContributionYNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.EndDateDatePicker.ValueChanged, AddressOf .BusinessLogic.EndDateDatePicker_ValueChanged
            AddHandler .Fields.FirstNameTextBox.TextChanged, AddressOf .BusinessLogic.FirstNameTextBox_TextChanged
            AddHandler .Fields.FTEYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FTEYNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.GreenCardYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.GreenCardYNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.HouseholdDaysTextBox.TextChanged, AddressOf .BusinessLogic.HouseholdDaysTextBox_TextChanged
            ' HouseholdDaysTextBox alone also gets Validated, which WinForms raises after focus
            ' leaves the box and its validation succeeds, so this handler sees the finished value
            ' rather than each keystroke.
            AddHandler .Fields.HouseholdDaysTextBox.Validated, AddressOf .BusinessLogic.HouseholdDaysTextBox_Validated
            AddHandler .Fields.HouseholdYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HouseholdYNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.LastNameTextBox.TextChanged, AddressOf .BusinessLogic.LastNameTextBox_TextChanged
            AddHandler .Fields.MiddleNameTextBox.TextChanged, AddressOf .BusinessLogic.MiddleNameTextBox_TextChanged
            AddHandler .Fields.OtherRelationshipTextTextBox.TextChanged, AddressOf .BusinessLogic.OtherRelationshipTextTextBox_TextChanged
            AddHandler .Fields.StartDateDatePicker.ValueChanged, AddressOf .BusinessLogic.StartDateDatePicker_ValueChanged
            AddHandler .Fields.TaxRelationshipIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxRelationshipIDComboBox_SelectedValueChanged
            AddHandler .Fields.USCitizenYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USCitizenYNAnswerIDComboBox_SelectedValueChanged
        End With
    End Sub

#End Region

End Class

End Namespace
