' Wires the About box's cancel button to the business logic's close handler.
Namespace About.Editor
  Public Class Controller
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      End With
    End Sub
  End Class
End Namespace
