Namespace TaxReturnFile.Details

	''' <summary>
	''' Wires control events to BusinessLogic handlers. It needs Fields and BusinessLogic built, and
	''' each new instance attaches the handlers again.
	''' </summary>
	Public Class Controller

		''' <summary>
		''' Subscribes handlers on the supplied configuration's BusinessLogic to its Fields
		''' controls: the save, cancel and download buttons, five tax return file grid events, the
		''' file list drop and the sub-type combo change, so those controls' reactions come from
		''' BusinessLogic.
		''' </summary>
		Public Sub New(ByVal config As Configuration)
      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        ' The cancel button is bound to CancelButton_Click, whose name lacks the Main prefix that
        ' the save button's handler name keeps.
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.DownloadAllButton.Click, AddressOf .BusinessLogic.DownloadAllButton_Click

        AddHandler .Fields.TaxReturnFileGrid.ButtonClick, AddressOf .BusinessLogic.TaxReturnFileGrid_ButtonClick
        AddHandler .Fields.TaxReturnFileGrid.GridChanged, AddressOf .BusinessLogic.TaxReturnFileGrid_GridChanged
        AddHandler .Fields.TaxReturnFileGrid.Leave, AddressOf .BusinessLogic.TaxReturnFileGrid_Leave
        AddHandler .Fields.TaxReturnFileGrid.RowClick, AddressOf .BusinessLogic.TaxReturnFileGrid_RowClick
        AddHandler .Fields.TaxReturnFileGrid.RowDoubleClick, AddressOf .BusinessLogic.TaxReturnFileGrid_RowDoubleClick

        ' Of the file list box's events, only DragDrop is subscribed in this constructor.
        AddHandler .Fields.FileListBox.DragDrop, AddressOf .BusinessLogic.FileListBox_DragDrop
        AddHandler .Fields.FileSubTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FileSubTypeIDComboBox_SelectedValueChanged

      End With
		End Sub


	End Class
End Namespace
