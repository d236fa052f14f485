Namespace TaxReturn_PropertyExpense.Editor
  ''' <summary>
  ''' Connects the editor's buttons, grid and property filter combo box in config.Fields to event
  ''' handlers on config.BusinessLogic, so user actions run the business-logic methods. All the
  ''' wiring happens once, in the constructor, and the controller keeps no state of its own.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' config.Fields and config.BusinessLogic must already exist, because each handler is bound to
    ''' those instances at construction.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
      With config
#Region " Forms "
        ' Each AddressOf below is bound to the BusinessLogic instance present at this moment, so
        ' assigning a different instance to config.BusinessLogic later leaves these events going
        ' to the old one.
        With .Fields

#Region " Buttons "

          AddHandler .MainCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click
          AddHandler .Main_AddTaxPropertyExpenseButton.Click, AddressOf config.BusinessLogic.MAIN_ADDTAXPROPERTYEXPENSEBUTTON_Click

#End Region

#Region " Grids "
          ' Both grid events go to separate BusinessLogic handlers, so button clicks and row
          ' double-clicks can act differently.
          AddHandler .Grid.ButtonClick, AddressOf config.BusinessLogic.Grid_ButtonClick
          AddHandler .Grid.RowDoubleClick, AddressOf config.BusinessLogic.Grid_RowDoubleClick
#End Region

#Region " Controls "

          AddHandler .Main_TaxPropertyIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.Main_TaxPropertyIDFilterComboBox_SelectedValueChanged

#End Region

        End With
#End Region


      End With

    End Sub

  End Class
End Namespace
