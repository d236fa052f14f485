' Connects the screen's controls to their BusinessLogic handlers once, when the configuration
' builds the controller.
Namespace TaxReturn_PFICSale.Editor
    Public Class Controller

#Region "   TAB   MAIN   "


#End Region

#Region "   GRID   "


#End Region


        Public Sub New(config As Configuration)
            With config

                ' Fields and BusinessLogic must already exist on the configuration, because every
                ' AddHandler here reads both of them.
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.Main_AddTaxPFICSaleButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXPFICSALEBUTTON_Click
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                AddHandler .Fields.Main_TaxPFICIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Main_TaxPFICIDFilterComboBox_SelectedValueChanged

            End With
        End Sub


    End Class
End Namespace
