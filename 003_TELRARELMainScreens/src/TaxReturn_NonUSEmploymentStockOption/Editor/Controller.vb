' Connects the dialog's cancel, add and grid events to the matching BusinessLogic handlers when
' the configuration builds the controller.
Imports TELRAREL.Common.Enums
Imports TELRAREL.Entities
Imports RalnoRo.WinForms.Base

Namespace TaxReturn_NonUSEmploymentStockOption.Editor
    Public Class Controller

        Public Sub New(config As Configuration)

            With config

                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_AddTaxEmploymentStockOption_NonUSButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXEMPLOYMENTSTOCKOPTION_NONUSBUTTON_Click

                ' Grid button clicks and row double clicks both end in the same edit path in
                ' BusinessLogic.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            End With

        End Sub

    End Class
End Namespace
