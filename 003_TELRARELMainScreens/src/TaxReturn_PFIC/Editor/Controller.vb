' Connects the editor's controls to BusinessLogic handlers. The constructor subscribes the save,
' cancel and add buttons, the grid's button and row double-click events, and the three combo
' boxes' value changes.
Imports RalnoRo.WinForms.Base

Namespace TaxReturn_PFIC.Editor

    Public Class Controller

        ''' <summary>
        ''' Reads Fields and BusinessLogic from config, so both must exist before this is
        ''' constructed. Each construction adds a further set of handlers, and nothing here removes
        ''' them.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            With config
                ' TAB: MAIN
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_AddTaxPFICButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXPFICBUTTON_Click
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                ' ComboBoxes
                AddHandler .Fields.PFICCriteriaYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PFICCriteriaYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.PFICStatementYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PFICStatementYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.PFICYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PFICYNAnswerIDComboBox_SelectedValueChanged
            End With
        End Sub
    End Class

End Namespace
