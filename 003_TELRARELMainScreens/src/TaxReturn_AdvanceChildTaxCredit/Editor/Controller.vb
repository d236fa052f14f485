' Attaches the editor's button, grid and combo box events to the matching BusinessLogic handlers.
' It reads Fields and BusinessLogic from the configuration, so both must exist before a Controller
' is built; Configuration.Initialise creates them first.
Namespace TaxReturn_AdvanceChildTaxCredit.Editor

    Public Class Controller

        Public Sub New(config As Configuration)

            With config

                'Handlers
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_AddTaxAdvanceChildTaxCreditButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXADVANCECHILDTAXCREDITBUTTON_Click

                ' Grid button clicks and row double-clicks go to separate handlers.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                AddHandler .Fields.AdvanceChildTaxCreditYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AdvanceChildTaxCreditYNAnswerIDComboBox_SelectedValueChanged

            End With

        End Sub

    End Class

End Namespace
