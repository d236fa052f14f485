' Connects the exchange-rate list screen's buttons, grid events and filter controls to handlers on
' the configuration's BusinessLogic. All the work happens in the constructor, and the class keeps
' no state of its own. The constructor reads config.Fields and config.BusinessLogic, so both must
' already exist when it runs. Configuration.Initialise creates them first and then creates the
' Controller only once.
Option Explicit On
Option Strict On

Namespace ExchangeRateDate.List

    Public Class Controller

        ''' <summary>
        ''' Handlers are attached with AddHandler and never detached here. Running this constructor
        ''' twice on the same Fields would attach each handler twice, so it would fire twice per
        ''' event.
        ''' </summary>
        Public Sub New(config As Configuration)

            With config

                ' ----------------------------------------
                ' Buttons
                ' ----------------------------------------
                ' ----- Save
                AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click

                ' ----- Cancel
                AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                ' The two import buttons go to handlers whose names are all upper case.
                ' ApplyInitialPermissions applies these buttons' permissions separately, so these
                ' clicks only set what happens when they are pressed.
                AddHandler .Fields.EditCSVImport_ExchangeRateDateButton.Click, AddressOf .BusinessLogic.EDITCSVIMPORT_EXCHANGERATEDATEBUTTON_Click
                AddHandler .Fields.ViewExchangeRateDateImportButton.Click, AddressOf .BusinessLogic.VIEWEXCHANGERATEDATEIMPORTBUTTON_Click

                ' ----------------------------------------
                ' Grid
                ' ----------------------------------------
                ' ----- Button Click
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

                ' ----- Grid Changed: Row Index Change
                AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged

                ' ----- Grid Leave
                AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave

                ' ----- Cell Value Edit Changed
                AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged

                ' ----- Cell Editor Initialised
                AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised

                ' ----- Row Clicked
                AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

                ' ----------------------------------------
                ' Filters: Main Panel
                ' ----------------------------------------
                ' ----- Buttons
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                ' Clear, collapse and expand each have a handler of their own.
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                ' SetContentPanelVisibility sets this button's modal permission to AccessDenied
                ' while the content panel is hidden and to Enabled when it shows.
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' ----- CurrencyID
                AddHandler .Fields.CurrencyIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDFilterComboBox_SelectedValueChanged
                ' Pressing Enter in a filter runs the same handler as the Filter button, so
                ' FilterButton_Click serves five events: the button click and the Enter key in
                ' each of the four filters.
                AddHandler .Fields.CurrencyIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' ----- ExchangeRateSourceID
                AddHandler .Fields.ExchangeRateSourceIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ExchangeRateSourceIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ExchangeRateSourceIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' ----- DateFrom
                AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
                ' Unlike the combo boxes, each date picker also has a Leave handler besides its
                ' change handler.
                AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
                AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' ----- DateTo
                AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
                AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
                AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With
        End Sub        

    End Class
End Namespace
