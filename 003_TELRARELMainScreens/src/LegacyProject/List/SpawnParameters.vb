' Carries the values passed when the legacy project list is opened. Setting ClientID to a value
' raises both spawn flags. Setting it to Nothing stores the null but leaves the flags unchanged.
Imports RalnoRo.WinForms.Extensions

Namespace LegacyProject.List

	Public Class SpawnParameters
		Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

		Sub New()
			MyBase.New()
			Me.HasSpawnCallValue = False
			Me.HasVisibleFilterSpawnCallValue = False
			Me._ClientID = Nothing
		End Sub

		Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

		Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue


		Private _ClientID As Nullable(Of Integer)

		Public Property ClientID As Nullable(Of Integer)
			Get
				Return _ClientID
			End Get
			Set(value As Nullable(Of Integer))
				_ClientID = value
				' The setter only ever raises the flags, so after a value has been set, later
				' assigning Nothing keeps them True.
				If value.HasValue Then Me.HasSpawnCallValue = True
				If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
			End Set
		End Property


	End Class

End Namespace
