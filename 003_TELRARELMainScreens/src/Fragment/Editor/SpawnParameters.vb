' Carries the fragment ID that an editor screen is opened with. Setting a non-null FragmentID also
' sets HasSpawnCallValue, while setting Nothing leaves that flag unchanged.
Imports RalnoRo.WinForms.Interfaces

Namespace Fragment.Editor
	Public Class SpawnParameters
		Implements ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

		Private _FragmentID As Integer? = Nothing

		Public Property FragmentID As Integer?
			Set(value As Integer?)
				_FragmentID = value
				If value.HasValue Then
					HasSpawnCallValue = True
				End If
			End Set
			Get
				Return _FragmentID
			End Get
		End Property
	End Class
End Namespace
