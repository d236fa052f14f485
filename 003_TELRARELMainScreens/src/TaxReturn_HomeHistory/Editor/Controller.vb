' Connects the cancel button, add button and grid events to their BusinessLogic handlers. It must
' be built after Configuration creates Fields and BusinessLogic, because the constructor reads
' both.
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Main.Screens.TaxReturn_HomeHistory.Editor

Namespace TaxReturn_HomeHistory.Editor
Public Class Controller

#Region "Constructors"

    Public Sub New(config As Configuration)
        With config
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.Main_AddTaxHomeHistoryButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXHOMEHISTORYBUTTON_Click
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

        End With
    End Sub

#End Region

End Class
End Namespace
