Namespace TaxHousehold.Editor
	''' <summary>
	''' Values passed to the editor when it opens. Setting either ID to a value marks the parameters
	''' as supplied.
	''' </summary>
	Public Class SpawnParameters
		Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

		Private _TaxHouseholdID As Integer?

		''' <summary>
		''' Gets or sets the TaxHouseholdID for this Screen
		''' </summary>
		Public Property TaxHouseholdID As Integer?
			Get
				Return _TaxHouseholdID
			End Get
			Set(value As Integer?)
				_TaxHouseholdID = value
				' The flag is only ever raised. Setting the ID back to Nothing leaves
				' HasSpawnCallValue True.
				If value.HasValue = True Then
					HasSpawnCallValue = True
				End If
			End Set
		End Property

		Private _TaxReturnID As Integer?

		''' <summary>
		''' Gets or sets the TaxReturnID for this Screen
		''' </summary>
		Public Property TaxReturnID As Integer?
			Get
				Return _TaxReturnID
			End Get
			Set(value As Integer?)
				_TaxReturnID = value
				' Same rule as TaxHouseholdID: either ID having a value is enough to set
				' HasSpawnCallValue.
				If value.HasValue = True Then
					HasSpawnCallValue = True
				End If
			End Set
		End Property

#Region " ISpawnParameters Interface "
		''' <summary>
		''' Gets whether or not any of the properties have been set before opening the screen.
		''' </summary>
		Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

		''' <summary>
		''' Gets whether or not any of the properties have been set to apply as a filter before opening the screen.
		''' </summary>
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

	End Class
End Namespace
