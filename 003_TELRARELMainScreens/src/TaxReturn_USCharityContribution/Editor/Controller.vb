' Wires the cancel button, the add button, and the grid's button-click and row-double-click events
' to BusinessLogic handlers, so config.Fields and config.BusinessLogic must exist beforehand.
Option Infer Off
Option Explicit On
Option Strict On

Namespace TaxReturn_USCharityContribution.Editor
Public Class Controller
  Public Sub New(config As Configuration)
    With config
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.Main_AddTaxCharityContributionButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXCHARITYCONTRIBUTIONBUTTON_Click
      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
      AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
    End With
  End Sub
End Class
End Namespace
