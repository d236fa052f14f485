' Connects the Click events of the screen's save and cancel buttons to the matching BusinessLogic
' handlers when it is constructed.
Imports RalnoRo.WinForms.Controls.Buttons

Namespace TeamLeave_Approval.Editor
  Public Class Controller

    Public Sub New(config As Configuration)

      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      End With

    End Sub

  End Class
End Namespace
