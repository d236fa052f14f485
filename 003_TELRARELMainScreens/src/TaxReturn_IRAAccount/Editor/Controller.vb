Option Explicit On
Option Infer Off
Option Strict On

Namespace TaxReturn_IRAAccount.Editor
''' <summary>
''' Connects the editor's controls to BusinessLogic handlers and holds no fields, so after the
''' constructor runs, events go straight from Fields to BusinessLogic.
''' </summary>
Public Class Controller

    Sub New(ByVal config As Configuration)
        With config
            ' These handlers are attached once, when Configuration creates the controller. Fields
            ' and BusinessLogic must already be built.
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.Main_AddTaxIRAContributionButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXIRACONTRIBUTIONBUTTON_Click
            ' The grid raises two separate events, a button click inside the grid and a row
            ' double-click, and each goes to its own handler.
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
            ' BusinessLogic runs each time the yes/no combo's selected value changes.
            AddHandler .Fields.IRAAccountYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.IRAAccountYNAnswerIDComboBox_SelectedValueChanged
        End With
    End Sub

End Class
End Namespace
