Imports TELRAREL.Common.Structures


Namespace TaxReturn_USInterest.Editor

	''' <summary>
	''' Connects field events to BusinessLogic handlers. Both Fields and BusinessLogic must already
	''' exist when it is constructed.
	''' </summary>
	Public Class Controller

		''' <summary>
		''' The constructor only attaches handlers and keeps no reference to config, and nothing
		''' here detaches them, so building a second Controller on the same Fields makes each event
		''' run its handler twice.
		''' </summary>
		Public Sub New(ByVal config As Configuration)

			With config

                ' Each AddressOf binds to the BusinessLogic instance held at this moment, so
                ' replacing config.BusinessLogic later does not redirect these events.
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_AddTaxInterest_USButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXINTEREST_USBUTTON_Click
                ' Grid button clicks and row double-clicks go to two separate handlers.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                AddHandler .Fields.USInterestForm1099AnswerTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USInterestForm1099AnswerTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.USInterestYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USInterestYNAnswerIDComboBox_SelectedValueChanged
            End With

        End Sub

	End Class

End Namespace
