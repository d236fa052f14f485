' Connects the screen's controls to their handlers so that user actions on the grid, the toolbar
' buttons and the filter panel run code in BusinessLogic. All the work happens once, in the
' constructor. It reads Fields and BusinessLogic from the configuration it is given and keeps no
' state of its own.
Namespace TaxReturn_PendingProforma.List
  Public Class Controller

    ''' <summary>
    ''' The config must already hold its Fields and BusinessLogic, because both are read here.
    ''' Configuration.Initialise builds those first and creates a Controller only while _controller
    ''' is Nothing, so each handler is added once per configuration.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

      With config
        AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
        AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
        AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
        AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        AddHandler .Fields.TaxYearFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxYearFilterComboBox_SelectedValueChanged
        ' Pressing Enter in any filter control runs the same handler as the Filter button, so the
        ' user can apply the filters straight from the keyboard.
        AddHandler .Fields.TaxYearFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.OfficeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OfficeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.OfficeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.ClientStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientStatusIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ClientStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.TaxContactUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxContactUIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.TaxContactUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        ' The search box is a text box, so it reports edits through TextChanged, not
        ' SelectedValueChanged like the combo boxes.
        AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
        AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      End With

    End Sub

  End Class
End Namespace
