' Connects the screen's buttons, grid, filter combo boxes and active checkbox to BusinessLogic
' handlers, all inside the constructor. Configuration.Initialise builds it once, after Fields and
' BusinessLogic exist; building another instance would attach every handler a second time.
Imports TELRAREL.Main.Screens.ProjectType.List


Namespace ProjectType.List

Public Class Controller

#Region " Constructors:"

    Public Sub New(config As Configuration)
        With config

            AddHandler .Fields.AddProjectTypeButton.Click, AddressOf .BusinessLogic.ADDPROJECTTYPEBUTTON_Click
            AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            AddHandler .Fields.TaxAuthorityIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxAuthorityIDFilterComboBox_SelectedValueChanged
            ' Pressing Enter in either filter combo box runs the same handler as the Filter
            ' button.
            AddHandler .Fields.TaxAuthorityIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.FilterExtensionTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterExtensionTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.FilterExtensionTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
        End With
    End Sub

#End Region

End Class

End Namespace
