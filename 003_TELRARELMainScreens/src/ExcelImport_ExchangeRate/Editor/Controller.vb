' Binds the Save and Cancel buttons' Click events to the BusinessLogic handlers once, when
' Configuration creates it.
Namespace ExcelImport_ExchangeRate.Editor

Public Class Controller

    Sub New(config As Configuration)
        With config

            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        End With
    End Sub
End Class
End Namespace
