' Connects the form to BusinessLogic: Save, Cancel and Delete clicks and both date pickers'
' ValueChanged events go to its handlers, attached once when Initialise builds the Controller.
Option Explicit On
Option Infer Off

Namespace TaxCapitalGainPropertyRentalPeriod.Editor
Public Class Controller

  Public Sub New(config As Configuration)
    With config
      AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

      ' Controls BusinessLogic 
      AddHandler .Fields.EndDateDatePicker.ValueChanged, AddressOf .BusinessLogic.EndDateDatePicker_ValueChanged

      ' Controls BusinessLogic 
      AddHandler .Fields.StartDateDatePicker.ValueChanged, AddressOf .BusinessLogic.StartDateDatePicker_ValueChanged

    End With
  End Sub


End Class
End Namespace
