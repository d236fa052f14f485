' Wires the list screen's controls to their BusinessLogic handlers when Configuration constructs
' it, after Fields and BusinessLogic, both of which must already exist. Enter in either filter
' combo goes to the same handler as the Filter button. Each combo's SelectedValueChanged goes to
' its own validation handler.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace QualityDesc.List
Public Class Controller

#Region "Constructor"

    ''' <summary>
    ''' Handlers are only added, never removed. Initialise builds a Controller only while its field
    ''' is Nothing, so re-initialising does not attach them twice.
    ''' </summary>
    Public Sub New(config As Configuration)
        With config
            AddHandler .Fields.AddQualityDescButton.Click, AddressOf .BusinessLogic.ADDQUALITYDESCBUTTON_Click

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            'Filter panel
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            'Checks if need to disable the Filter Button
            AddHandler .Fields.TeamRoleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamRoleIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.TeamRoleIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.JobTitleGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobTitleGroupIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.JobTitleGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        End With
    End Sub

#End Region

End Class
End Namespace
