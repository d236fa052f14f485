' Attaches the role grid's button and change events and the Save and Cancel clicks to
' BusinessLogic; Configuration.Initialise runs it once, after Fields and BusinessLogic exist.
Namespace DBUserRole.List
Public Class Controller

    Public Sub New(ByVal config As Configuration)

        With config

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
            AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
            AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        End With

    End Sub

End Class
End Namespace
