' Carries the values a caller supplies when opening the editor. Only TaxReturnID is defined, and
' RefreshControls copies it into Fields on first load.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_IRSConsent2.Editor
Public Class SpawnParameters
	Implements ISpawnParameters


#Region " Spawn Parameters "

	Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

	Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

	Private _TaxReturnID As Integer? = Nothing
	Public Property TaxReturnID As Integer?
		Get
			Return _TaxReturnID
		End Get
		Set(value As Integer?)
			_TaxReturnID = value
			' A non-Nothing id marks HasSpawnCallValue; setting Nothing later does not clear it.
			If value IsNot Nothing Then Me.HasSpawnCallValue = True
		End Set
	End Property

#End Region
End Class
End Namespace
