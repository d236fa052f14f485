' Connects the dialog's control events to the BusinessLogic handlers in its constructor, reading
' Fields and BusinessLogic, which Configuration creates before it. Leaving the search box and
' pressing Enter in it both run the same search handler, and a grid double-click reaches the
' select logic through its own permission check.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Dates
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.RadioButtons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Layout.Panels


Namespace DBUser.Selector
Public Class Controller

    Public Sub New(config As Configuration)
        With config
#Region " Filter Box "
            AddHandler .Fields.SearchTextBox.Validated, AddressOf .BusinessLogic.SearchTextBox_Validated
            AddHandler .Fields.SearchTextBox.EnterKeyPressed, AddressOf .BusinessLogic.SearchTextBox_Validated
#End Region

#Region " Grid "
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
#End Region

#Region " Buttons "
            AddHandler .Fields.MainClearButton.Click, AddressOf .BusinessLogic.ClearButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
#End Region

        End With
    End Sub
End Class
End Namespace
