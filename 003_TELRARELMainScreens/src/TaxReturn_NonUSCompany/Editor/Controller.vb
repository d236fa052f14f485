' Connects the editor's button, grid, combo box and text box events to the matching BusinessLogic
' handlers; this wiring is done once, in the constructor. The class keeps no state of its own. It
' needs the configuration's Fields and BusinessLogic to exist already, which Initialise guarantees
' by creating both before the Controller. Handlers are added but never removed here. Building a
' second Controller for the same configuration would therefore make each event call its handler
' twice.
Namespace TaxReturn_NonUSCompany.Editor
    Public Class Controller

        Public Sub New(config As Configuration)

            With config

                ' Tab Main Buttons
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                ' Cancel goes to a general CancelButton_Click handler, while save and add use
                ' handlers specific to this screen.
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_AddTaxCompanyButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXCOMPANYBUTTON_Click

                ' Both a button click inside a grid row and a double-click on a row reach
                ' BusinessLogic, each through its own handler.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                ' ComboBoxes
                AddHandler .Fields.NonUSCompany10PercentYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSCompany10PercentYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.NonUSCompany50PercentYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSCompany50PercentYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSCompanyAcquiredThisYearYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSCompanyFamilyAcquiredThisYearYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.NonUSCompanyFamilyPercentIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSCompanyFamilyPercentIDComboBox_SelectedValueChanged
                AddHandler .Fields.NonUSCompanyFamilyYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSCompanyFamilyYNAnswerIDComboBox_SelectedValueChanged

                ' Interactive Text Boxes
                AddHandler .Fields.NonUSCompanyNotesTextBox.TextChanged, AddressOf .BusinessLogic.NonUSCompanyNotesTextBox_TextChanged

                AddHandler .Fields.NonUSCompanyQuestionnaireYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSCompanyQuestionnaireYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.NonUSCompanyYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSCompanyYNAnswerIDComboBox_SelectedValueChanged

            End With

        End Sub

    End Class
End Namespace
