' Connects the screen's tab strip, buttons and invalid-import grid events to handler methods on
' BusinessLogic, so every user action on this screen is routed there.
Namespace ExchangeRateImport.Details
Public Class Controller

    Public Sub New(ByVal config As Configuration)

        ' Fields and BusinessLogic must already exist when this runs; Configuration.Initialise
        ' creates both before constructing the Controller, and a null here would be caught there
        ' and abort the screen.
        With config
            ' Apply custom event handlers here with subroutines in Business Logic
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

            AddHandler .Fields.CommitImportButton.Click, AddressOf .BusinessLogic.COMMITIMPORTBUTTON_Click
            AddHandler .Fields.CancelImportButton.Click, AddressOf .BusinessLogic.CANCELIMPORTBUTTON_Click
            AddHandler .Fields.DiscardInvalidRowsButton.Click, AddressOf .BusinessLogic.DiscardInvalidRowsButton_Click
            AddHandler .Fields.ExportExchangeRateDate_InvalidImportButton.Click, AddressOf .BusinessLogic.ExportExchangeRateDate_InvalidImportButton_Click
            AddHandler .Fields.ViewExchangeRateDateButton.Click, AddressOf .BusinessLogic.VIEWEXCHANGERATEDATEBUTTON_Click

            ' Only the invalid-import grid gets button-click and row double-click handlers; the
            ' valid-import grid has no events wired here.
            AddHandler .Fields.ExchangeRate_InvalidImportGrid.ButtonClick, AddressOf .BusinessLogic.ExchangeRate_InvalidImportGrid_ButtonClick
            AddHandler .Fields.ExchangeRate_InvalidImportGrid.RowDoubleClick, AddressOf .BusinessLogic.ExchangeRate_InvalidImportGrid_RowDoubleClick

        End With

    End Sub

End Class
End Namespace
