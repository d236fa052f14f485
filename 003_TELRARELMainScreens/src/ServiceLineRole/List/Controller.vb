' Connects the screen's buttons, grid and filter combo boxes to BusinessLogic handlers, all in the
' constructor; it keeps no state of its own. It reads config.Fields and config.BusinessLogic, so
' both must already exist, which Configuration.Initialise ensures by creating them first. Because
' Initialise creates it only while none exists, each event gets one subscription per
' Configuration.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common.Structures

Namespace ServiceLineRole.List

    Public Class Controller

        Public Sub New(config As Configuration)

            With config

                AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
                AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
                AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
                AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                AddHandler .Fields.ServiceLineIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceLineIDFilterComboBox_SelectedValueChanged
                ' Pressing Enter in either filter combo box runs the same handler as the Filter
                ' button.
                AddHandler .Fields.ServiceLineIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.TeamRoleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamRoleIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.TeamRoleIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With

        End Sub

    End Class

End Namespace
