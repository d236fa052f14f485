Namespace Affiliation.List
''' <summary>
''' Routes save, cancel and grid events to the business logic. Configuration builds it after Fields
''' and BusinessLogic, because both are read here.
''' </summary>
Public Class Controller

  Public Sub New(config As Configuration)

    With config

      ' Fields
      AddHandler CType(.Fields.GridSaveButton, RalnoRo.WinForms.Controls.Buttons.Button).Click, AddressOf .BusinessLogic.GridSaveButton_Click
      AddHandler CType(.Fields.GridCancelButton, RalnoRo.WinForms.Controls.Buttons.Button).Click, AddressOf .BusinessLogic.CancelButton_Click

      ' Grid Controls
      AddHandler CType(.Fields.Grid, RalnoRo.WinForms.Controls.Grids.Grid).ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
      AddHandler CType(.Fields.Grid, RalnoRo.WinForms.Controls.Grids.Grid).GridChanged, AddressOf .BusinessLogic.Grid_GridChanged

      AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
      AddHandler CType(.Fields.Grid, RalnoRo.WinForms.Controls.Grids.Grid).RowClick, AddressOf .BusinessLogic.Grid_RowClick

    End With

  End Sub

End Class
End Namespace
