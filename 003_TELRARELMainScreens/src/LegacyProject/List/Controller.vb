Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls

Namespace LegacyProject.List
    ''' <summary>
    ''' Wires every screen control to its BusinessLogic handler. It must be constructed after Fields
    ''' and BusinessLogic exist, because it reads both.
    ''' </summary>
    Public Class Controller
        ''' <summary>
        ''' All wiring happens once, in this constructor, and nothing here removes a handler, so
        ''' each stays attached for as long as its control exists. Constructing a second Controller
        ''' over the same Configuration would add every handler again, and each event would then run
        ''' its handler twice.
        ''' </summary>
        Sub New(config As Configuration)
            ' Every member below is read through config. If config.Fields is Nothing, the first
            ' AddHandler throws a NullReferenceException and no control gets wired.
            With config

                ' Let us put event handlers here

                ' Controls
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
                ' The grid raises two separate events, and each has its own handler, so a button
                ' click inside a row and a double click on the row are handled apart.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                ' The Filter button's handler is the one that every EnterKeyPressed binding
                ' further down also calls.
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                ' Collapse and expand are two separate buttons with two handlers, not one toggle.
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                'FilterTab


                AddHandler .Fields.FileHolderUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FileHolderUIDFilterComboBox_SelectedValueChanged
                ' Enter in any filter control runs the same handler as the Filter button, so
                ' pressing Enter applies the whole filter set.
                AddHandler .Fields.FileHolderUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The client selector is tracked through its text, and its separate button opens
                ' the lookup.
                AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
                AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
                AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' Each combo box from here on follows one pattern. A selection change goes to a
                ' handler of its own, distinct from FilterButton_Click, while Enter goes to
                ' FilterButton_Click.
                AddHandler .Fields.FilterTaxYearFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterTaxYearFilterComboBox_SelectedValueChanged
                AddHandler .Fields.FilterTaxYearFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ProjectTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProjectTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.OfficeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OfficeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.OfficeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.TaxContactUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxContactUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.TaxContactUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.AdminUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AdminUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AdminUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ProjectComplexityIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectComplexityIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProjectComplexityIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' A new filter combo box needs both bindings to behave like its neighbours.
                ' Without its EnterKeyPressed line, pressing Enter in it would not apply the
                ' filter.
                AddHandler .Fields.LegacyProjectStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LegacyProjectStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.LegacyProjectStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.TeamMemberUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamMemberUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.TeamMemberUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The convertible checkbox has no Enter binding. Only its toggle change is
                ' handled.
                AddHandler .Fields.IsConvertibleFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsConvertibleFilterCheckBox_ToggleStateChanged


            End With
        End Sub
    End Class
End Namespace
