Namespace TaxReturn_CapitalGainPropertyImprovement.Editor
    Public Class Controller
        ''' <summary>
        ''' Handlers are added once per Configuration, because Initialise creates the Controller
        ''' only once.
        ''' </summary>
        Public Sub New(config As Configuration)

            ' Each event on a control in config.Fields is routed to a handler on
            ' config.BusinessLogic, so all behaviour lives there and the Controller keeps no
            ' fields of its own.
            With config

                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_AddTaxCapitalGainPropertyImprovementButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXCAPITALGAINPROPERTYIMPROVEMENTBUTTON_Click
                ' Button clicks inside the grid and double-clicks on a whole row go to two
                ' separate handlers.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                ' The handler runs on every change of the filter combo's selected value.
                AddHandler .Fields.Main_TaxCapitalGainPropertyIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Main_TaxCapitalGainPropertyIDFilterComboBox_SelectedValueChanged

            End With

        End Sub

    End Class
End Namespace
