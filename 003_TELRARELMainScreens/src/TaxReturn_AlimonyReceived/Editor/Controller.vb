Option Explicit On
Option Strict On

Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Panels

Namespace TaxReturn_AlimonyReceived.Editor
''' <summary>
''' Routes the editor's save, cancel and add buttons, grid events and answer combo box to their
''' handlers on the configured BusinessLogic, so this class holds no state of its own.
''' </summary>
Public Class Controller

    ''' <summary>
    ''' Handlers are taken from config.BusinessLogic when this runs. BusinessLogic and Fields must
    ''' already exist, and each new Controller adds the handlers again.
    ''' </summary>
    Public Sub New(config As Configuration)
        ' The handlers are bound to the object in BusinessLogic at this moment, so replacing it on
        ' config later leaves them attached to the old one.
        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.Main_AddTaxAlimony_ReceivedButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXALIMONY_RECEIVEDBUTTON_Click
            ' The grid's in-row button clicks and row double clicks are wired separately.
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
            AddHandler .Fields.AlimonyReceivedYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AlimonyReceivedYNAnswerIDComboBox_SelectedValueChanged
        End With
    End Sub

End Class
End Namespace
