Imports RalnoRo.WinForms.Controls

Namespace TaxReturn_PropertyIncome.Editor
''' <summary>
''' Routes events from the controls in config.Fields to handler methods on config.BusinessLogic, and
''' keeps no state of its own, so all editor behaviour lives in those handlers.
''' </summary>
Public Class Controller

   ''' <summary>
   ''' Handlers are attached once, here. config.Fields and config.BusinessLogic must already exist
   ''' when this runs.
   ''' </summary>
   Public Sub New(ByVal config As Configuration)

      ' Each AddHandler adds another subscription, so building a second Controller over the same
      ' config would make every handler run twice per event.
      With config

         ' ### Grids
         AddHandler .Fields.Grid.ButtonClick, AddressOf config.BusinessLogic.Grid_ButtonClick
         ' Button clicks and row double-clicks on the same grid go to separate handlers.
         AddHandler .Fields.Grid.RowDoubleClick, AddressOf config.BusinessLogic.Grid_RowDoubleClick

         ' ### Buttons
         AddHandler .Fields.MainSaveButton.Click, AddressOf config.BusinessLogic.MainSaveButton_Click
         AddHandler .Fields.MainCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click
         AddHandler .Fields.Main_AddTaxPropertyButton.Click, AddressOf config.BusinessLogic.MAIN_ADDTAXPROPERTYBUTTON_Click

         ' ### Combos
         AddHandler .Fields.PropertyIncomeYNAnswerIDComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.PropertyIncomeYNAnswerIDComboBox_SelectedValueChanged

      End With

   End Sub

End Class
End Namespace
