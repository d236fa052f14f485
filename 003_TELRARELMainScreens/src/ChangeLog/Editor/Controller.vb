' Wires the cancel button's Click to the business logic's handler.
Option Strict On


Namespace ChangeLog.Editor
Public Class Controller

    Public Sub New(config As Configuration)
        With config
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        End With
    End Sub
End Class
End Namespace
