' Connects the screen's tab, button and invalid-import grid events to BusinessLogic handlers as it
' is constructed, and keeps no state of its own. It reads Fields and BusinessLogic from the
' configuration, so both must already exist. Each new Controller adds another set of handlers.
Namespace ExchangeRateDateImport.Details

    Public Class Controller

        Public Sub New(ByVal config As Configuration)
            With config
                ' Set up event handlers

                ' Screen event handlers
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                ' Button event handlers
                AddHandler .Fields.CommitImportButton.Click, AddressOf .BusinessLogic.COMMITIMPORTBUTTON_Click
                AddHandler .Fields.CancelImportButton.Click, AddressOf .BusinessLogic.CANCELIMPORTBUTTON_Click
                AddHandler .Fields.DiscardInvalidRowsButton.Click, AddressOf .BusinessLogic.DiscardInvalidRowsButton_Click
                AddHandler .Fields.ExportExchangeRateDate_InvalidImportButton.Click, AddressOf .BusinessLogic.ExportExchangeRateDate_InvalidImportButton_Click
                AddHandler .Fields.ViewExchangeRateDateButton.Click, AddressOf .BusinessLogic.VIEWEXCHANGERATEDATEBUTTON_Click

                ' Grid event handlers
                AddHandler .Fields.ExchangeRateDate_InvalidImportGrid.ButtonClick, AddressOf .BusinessLogic.ExchangeRateDate_InvalidImportGrid_ButtonClick
                ' Only the invalid-import grid gets handlers, for both button clicks and row
                ' double-clicks.
                AddHandler .Fields.ExchangeRateDate_InvalidImportGrid.RowDoubleClick, AddressOf .BusinessLogic.ExchangeRateDate_InvalidImportGrid_RowDoubleClick

            End With
        End Sub

    End Class

End Namespace
