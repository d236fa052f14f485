' Wires the screen's button and grid events to BusinessLogic handlers once, at construction.
' Fields and BusinessLogic must already exist, which the order in Configuration.Initialise
' ensures.
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_FBAR.Editor
Public Class Controller

    Public Sub New(config As Configuration)
        With config
            'CANCEL BUTTON
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            'MAIN TAB Add TaxFBAR BUTTON
            AddHandler .Fields.Main_AddTaxFBARButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXFBARBUTTON_Click

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

        End With
    End Sub

End Class
End Namespace
