Option Explicit On

Imports RalnoRo.WinForms.Base

Namespace DBFragmentField.Details
    ''' <summary>
    ''' Wires control events to BusinessLogic handlers. Handlers are never removed, so a second
    ''' instance would make each one fire twice; Configuration creates only one.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' config.Fields and config.BusinessLogic must already be set; if either is Nothing, this
        ''' constructor throws.
        ''' </summary>
        Public Sub New(config As Configuration)
            ' Each AddressOf binds its delegate to the BusinessLogic object held by config at this
            ' moment, so replacing config.BusinessLogic later would not redirect these controls.
            ' Each event below gets exactly one handler from this constructor, so the order of
            ' these statements does not change the order in which handlers run.
            With config
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
                ' Unlike the cancel buttons, each of the three save buttons has its own handler,
                ' so saving logic is kept separate per tab.
                AddHandler .Fields.DBFragmentFieldSaveButton.Click, AddressOf .BusinessLogic.DBFragmentFieldSaveButton_Click
                AddHandler .Fields.CCHTaxReturnWorksheetSectionSaveButton.Click, AddressOf .BusinessLogic.CCHTaxReturnWorksheetSectionSaveButton_Click
                AddHandler .Fields.CCHTaxReturnFieldSaveButton.Click, AddressOf .BusinessLogic.CCHTaxReturnFieldSaveButton_Click
                ' All three cancel buttons share one handler.
                AddHandler .Fields.DBFragmentFieldCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                ' Because one delegate serves all three cancel buttons, any behaviour that differs
                ' per tab must come from the sender argument or from other state, not from which
                ' method runs.
                AddHandler .Fields.CCHTaxReturnWorksheetSectionCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.CCHTaxReturnFieldCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                ' FragmentGrid reacts to double-clicks but has no RowClick wiring, unlike the
                ' other three grids.
                AddHandler .Fields.FragmentGrid.ButtonClick, AddressOf .BusinessLogic.FragmentGrid_ButtonClick
                AddHandler .Fields.FragmentGrid.RowDoubleClick, AddressOf .BusinessLogic.FragmentGrid_RowDoubleClick
                ' DBFragmentFieldGrid is wired for button clicks here and for change, leave and
                ' row events below.
                AddHandler .Fields.DBFragmentFieldGrid.ButtonClick, AddressOf .BusinessLogic.DBFragmentFieldGrid_ButtonClick
                ' GridChanged and Leave are wired on the three editable grids only. FragmentGrid
                ' gets just button and double-click events.
                AddHandler .Fields.DBFragmentFieldGrid.GridChanged, AddressOf .BusinessLogic.DBFragmentFieldGrid_GridChanged
                AddHandler .Fields.DBFragmentFieldGrid.Leave, AddressOf .BusinessLogic.DBFragmentFieldGrid_Leave
                ' DBFragmentFieldGrid is the only grid wired for both RowClick and RowDoubleClick,
                ' so a change to one handler may need checking against the other.
                AddHandler .Fields.DBFragmentFieldGrid.RowClick, AddressOf .BusinessLogic.DBFragmentFieldGrid_RowClick
                AddHandler .Fields.DBFragmentFieldGrid.RowDoubleClick, AddressOf .BusinessLogic.DBFragmentFieldGrid_RowDoubleClick
                AddHandler .Fields.CCHTaxReturnWorksheetSectionGrid.ButtonClick, AddressOf .BusinessLogic.CCHTaxReturnWorksheetSectionGrid_ButtonClick
                AddHandler .Fields.CCHTaxReturnWorksheetSectionGrid.GridChanged, AddressOf .BusinessLogic.CCHTaxReturnWorksheetSectionGrid_GridChanged
                AddHandler .Fields.CCHTaxReturnWorksheetSectionGrid.Leave, AddressOf .BusinessLogic.CCHTaxReturnWorksheetSectionGrid_Leave
                ' CellEditorInitialised is wired on the worksheet-section and field grids but not
                ' on DBFragmentFieldGrid, so an editor-setup step added for that grid would need
                ' its own AddHandler.
                AddHandler .Fields.CCHTaxReturnWorksheetSectionGrid.CellEditorInitialised, AddressOf .BusinessLogic.CCHTaxReturnWorksheetSectionGrid_CellEditorInitialised
                AddHandler .Fields.CCHTaxReturnWorksheetSectionGrid.RowClick, AddressOf .BusinessLogic.CCHTaxReturnWorksheetSectionGrid_RowClick
                AddHandler .Fields.CCHTaxReturnFieldGrid.ButtonClick, AddressOf .BusinessLogic.CCHTaxReturnFieldGrid_ButtonClick
                AddHandler .Fields.CCHTaxReturnFieldGrid.GridChanged, AddressOf .BusinessLogic.CCHTaxReturnFieldGrid_GridChanged
                AddHandler .Fields.CCHTaxReturnFieldGrid.Leave, AddressOf .BusinessLogic.CCHTaxReturnFieldGrid_Leave
                ' CellValueChanged is wired on CCHTaxReturnFieldGrid alone; the other grids report
                ' edits only through GridChanged.
                AddHandler .Fields.CCHTaxReturnFieldGrid.CellValueChanged, AddressOf .BusinessLogic.CCHTaxReturnFieldGrid_CellValueChanged
                AddHandler .Fields.CCHTaxReturnFieldGrid.CellEditorInitialised, AddressOf .BusinessLogic.CCHTaxReturnFieldGrid_CellEditorInitialised
                AddHandler .Fields.CCHTaxReturnFieldGrid.RowClick, AddressOf .BusinessLogic.CCHTaxReturnFieldGrid_RowClick
                ' The filter panel's four buttons each go to a separate handler, including
                ' collapse and expand, which are not combined into one toggle.
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
                ' A new selection in the fragment combo goes to its own handler, separate from the
                ' Filter handler that Enter triggers on the same combo.
                AddHandler .Fields.FragmentIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FragmentIDFilterComboBox_SelectedValueChanged
                ' Pressing Enter in the fragment filter runs the same handler as clicking Filter.
                AddHandler .Fields.FragmentIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' ShowScreen clears this combo while SECV.IsSuppressEvents is True.
                AddHandler .Fields.DBFragmentField_ScreenControlIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DBFragmentField_ScreenControlIDFilterComboBox_SelectedValueChanged
            End With
        End Sub

    End Class

End Namespace
