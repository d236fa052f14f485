' Attaches the dialog's event handlers once, when the controller is built, so the configuration's
' Fields and BusinessLogic must already exist. Building a second controller on the same
' configuration would attach every handler a second time.
Namespace Client.Selector
    ''' <summary>
    ''' Routes the client search dialog's events to BusinessLogic.
    ''' </summary>
    Public Class Controller
        Sub New(config As Configuration)
            With config
                AddHandler .Fields.SearchTextBox.Validated, AddressOf .BusinessLogic.SearchTextBox_Validated
                ' Pressing Enter in the search box runs the same handler as validation, so the
                ' user gets the same result either way.
                AddHandler .Fields.SearchTextBox.EnterKeyPressed, AddressOf .BusinessLogic.SearchTextBox_Validated
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                AddHandler .Fields.MainClearButton.Click, AddressOf .BusinessLogic.ClearButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            End With
        End Sub
    End Class
End Namespace
