Namespace Controls.ListBoxes
	''' <summary>
	''' Takes files dragged from the file manager onto a ListBox: each becomes an unbound item (file
	''' name shown, full path kept) and the list raises DragDrop.
	''' </summary>
	Public Class ListBoxDragDropHelper
		Private ReadOnly _listBox As ListBox

		Public Sub New(listBox As ListBox)
			_listBox = listBox
			AddHandler _listBox.ListControl.DragEnter, AddressOf List_DragEnter
			AddHandler _listBox.ListControl.DragDrop, AddressOf List_DragDrop
		End Sub

		Public Sub RemoveHandlers()
			RemoveHandler _listBox.ListControl.DragEnter, AddressOf List_DragEnter
			RemoveHandler _listBox.ListControl.DragDrop, AddressOf List_DragDrop
		End Sub

		Private Sub List_DragEnter(sender As Object, e As DragEventArgs)
			e.Effect = If(e.Data.GetDataPresent(DataFormats.FileDrop), DragDropEffects.Copy, DragDropEffects.None)
		End Sub

		Private Sub List_DragDrop(sender As Object, e As DragEventArgs)
			Dim files = TryCast(e.Data.GetData(DataFormats.FileDrop), String())
			If files Is Nothing OrElse files.Length = 0 Then Return
			For Each file In files
				_listBox.AddItem(New ListBoxItem(IO.Path.GetFileName(file), file))
			Next
			_listBox.OnItemsDropped()
		End Sub
	End Class
End Namespace
