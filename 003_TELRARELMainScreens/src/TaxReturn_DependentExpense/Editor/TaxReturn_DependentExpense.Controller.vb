' Connects the editor's controls to their BusinessLogic handlers when it is constructed: four
' buttons, two grids and the yes/no combo box. It reads config.Fields and config.BusinessLogic, so
' both must already exist. Initialise builds it only while _controller is Nothing, which keeps the
' handlers from being attached twice.
Namespace TaxReturn_DependentExpense.Editor

    Public Class Controller
        ' Constructor
        Public Sub New(config As Configuration)
            With config
                'BUTTONS
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_AddTaxDependentExpenseButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXDEPENDENTEXPENSEBUTTON_Click
                AddHandler .Fields.Main_AddTaxDependentProviderButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXDEPENDENTPROVIDERBUTTON_Click

                'GRIDS
                AddHandler .Fields.TaxDependentExpenseGrid.ButtonClick, AddressOf .BusinessLogic.TaxDependentExpenseGrid_ButtonClick
                ' Each grid routes a button click and a row double-click to separate handlers.
                AddHandler .Fields.TaxDependentExpenseGrid.RowDoubleClick, AddressOf .BusinessLogic.TaxDependentExpenseGrid_RowDoubleClick
                AddHandler .Fields.TaxDependentProviderGrid.ButtonClick, AddressOf .BusinessLogic.TaxDependentProviderGrid_ButtonClick
                AddHandler .Fields.TaxDependentProviderGrid.RowDoubleClick, AddressOf .BusinessLogic.TaxDependentProviderGrid_RowDoubleClick

                'COMBOBOXES
                AddHandler .Fields.DependentExpenseYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DependentExpenseYNAnswerIDComboBox_SelectedValueChanged

            End With

        End Sub

    End Class

End Namespace
