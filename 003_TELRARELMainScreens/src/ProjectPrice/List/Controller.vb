' Connects the list screen's controls to their handlers. The constructor attaches each button,
' grid and filter combo box event in Fields to a method on BusinessLogic, so all event work runs
' there. It reads both through the configuration, so they must already be built when a Controller
' is created.
Namespace ProjectPrice.List
Public Class Controller

    Public Sub New(config As Configuration)
        With config

            '     ##### # #     ##### ##### ####    #####  ###  ####  #   #  ##
            '       #   # #       #   #   # #   #     #   #   # #   # #   # #  #
            '       #   # #       #   ####  #   #     #   #   # ####  #   # ####
            '       #   # #       #   #   # #   #     #   #   # #   # #   # #  #
            '       #   # ##### ##### #   # ####      #    ###  #   #  ###  #  #
            AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
            AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
            AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
            AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
            AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

            '    ####  ##### #   # ##### #########   ####
            '   #      #   # #   # #     #   #   # #
            '    ###   ##### #   # ####  #   ####   ###
            '       #  #   # #   # #     #   #   #     #
            '   ####   #   #  ###  ##### #   #   # ####
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            ' Each filter combo box sends its value changes to its own handler. Its Enter key,
            ' however, goes to FilterButton_Click, so pressing Enter in any filter applies the
            ' filters the same way as clicking the filter button.
            AddHandler .Fields.CalendarYearFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CalendarYearFilterComboBox_SelectedValueChanged
            AddHandler  .Fields.CalendarYearFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ProjectTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectTypeIDFilterComboBox_SelectedValueChanged
            AddHandler  .Fields.ProjectTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ProjectComplexityIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectComplexityIDFilterComboBox_SelectedValueChanged
            AddHandler  .Fields.ProjectComplexityIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.CurrencyIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDFilterComboBox_SelectedValueChanged
            AddHandler  .Fields.CurrencyIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        End With

    End Sub
End Class
End Namespace
