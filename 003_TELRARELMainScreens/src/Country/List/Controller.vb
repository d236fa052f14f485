' Hooks the save, cancel and grid events to BusinessLogic handlers once, when Configuration
' creates this class. Fields and BusinessLogic must already be built.
Namespace Country.List
Public Class Controller

  Public Sub New(config As Configuration)

    With config

      ' Fields
      AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
      AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

      ' Grid Controls
      AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged

      AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
      AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

    End With

  End Sub

End Class
End Namespace
