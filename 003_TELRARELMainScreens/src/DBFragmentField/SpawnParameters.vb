' Implements ISpawnParameters as a plain holder of two Boolean flags backed by private fields,
' both False after construction.
Imports RalnoRo.WinForms.Interfaces

Namespace DBFragmentField.Details
	
	Public Class SpawnParameters
        Implements ISpawnParameters

		Private _HasSpawnCallValue As Boolean
		Private _HasVisibleFilterSpawnCallValue As Boolean
		
		Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
			Get
				Return _HasSpawnCallValue
			End Get
            Set
                _HasSpawnCallValue = Value
            End Set
        End Property

		Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
				Return _HasVisibleFilterSpawnCallValue
			End Get
            Set
                _HasVisibleFilterSpawnCallValue = Value
            End Set
        End Property
		

		''' <summary>
		''' Sets both flags through the properties. False matches the Boolean default, so a caller
		''' must set either flag to True explicitly.
		''' </summary>
		Public Sub New()
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False
        End Sub

    End Class

End Namespace
