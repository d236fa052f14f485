Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_CapitalGainProperty.Editor

	Public Class SpawnParameters
		Implements ISpawnParameters

		''' <summary>
		''' Starts with both flags False and no tax return ID, so a new instance reports no spawn
		''' value until TaxReturnID gets a value.
		''' </summary>
		Public Sub New()
			HasSpawnCallValue = False
			HasVisibleFilterSpawnCallValue = False
			Me._TaxReturnID = Nothing
		End Sub


		Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

		Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

		Private _TaxReturnID As Integer?
		''' <summary>
		''' A value sets HasSpawnCallValue to True. Setting Nothing never resets the flag to False.
		''' </summary>
		Public Property TaxReturnID As Integer?
			Get
				Return Me._TaxReturnID
			End Get
			Set(ByVal value As Integer?)
				' Assigning Nothing after a value clears the stored ID, but HasSpawnCallValue
				' stays True from the earlier value.
				Me._TaxReturnID = value
				If value.HasValue Then
					Me.HasSpawnCallValue = True
				End If
			End Set
		End Property
	End Class

End Namespace
