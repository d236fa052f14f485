' Holds State, an immutable set of four flags describing the editor's mode and record, and
' Controller, which connects the screen's buttons and combo box selection changes to the matching
' BusinessLogic handlers.
Namespace TaxStateFiling.Editor

	''' <summary>
	''' The read-only auto properties can be set only by this constructor, so a State value never
	''' changes after it is built.
	''' </summary>
	Public Structure State
		Public ReadOnly Property Add() As Boolean
		Public ReadOnly Property Edit() As Boolean
		Public ReadOnly Property InclSpouse_IsNo() As Boolean
		Public ReadOnly Property TaxReturnStatusID_IsFinal() As Boolean

		Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal InclSpouse_IsNo As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
			Me.Add = Add
			Me.Edit = Edit
			Me.InclSpouse_IsNo = InclSpouse_IsNo
			Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
		End Sub
	End Structure

	Public Class Controller

		''' <summary>
		''' Handlers are attached once, when the controller is constructed. Fields and BusinessLogic
		''' must already be built at that point.
		''' </summary>
		Public Sub New(ByVal config As Configuration)
			With config
				AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

				AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged
				AddHandler .Fields.USStateIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USStateIDComboBox_SelectedValueChanged
			End With
		End Sub

	End Class

End Namespace
