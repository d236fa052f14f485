' Carries the optional IDs the editor is spawned with. Giving either ID a value raises
' HasSpawnCallValue.
Imports RalnoRo.WinForms.Interfaces
Namespace TaxStateFiling.Editor
Public Class SpawnParameters : Implements ISpawnParameters
''' <summary>
''' Stays False until one of the ID setters below receives a value.
''' </summary>
Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
Private _TaxReturnID As Integer? = Nothing
Public Property TaxReturnID As Integer?
	Get
		Return _TaxReturnID
	End Get
	Set(value As Integer?)
		_TaxReturnID = value
		' Setting Nothing never lowers the flag, so once any ID has been given it stays True.
		If value IsNot Nothing Then
			HasSpawnCallValue = True
		End If
	End Set
End Property
Private _TaxStateFilingID As Integer? = Nothing
Public Property TaxStateFilingID As Integer?
	Get
		Return _TaxStateFilingID
	End Get
	Set(value As Integer?)
		_TaxStateFilingID = value
		If value IsNot Nothing Then
			HasSpawnCallValue = True
		End If
	End Set
End Property
End Class
End Namespace
