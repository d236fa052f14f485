' Carries the record ID a caller passes when opening the editor; RefreshControls reads it on the
' first load.
Imports RalnoRo.WinForms

Namespace DBFragmentField.Editor
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
        Public Property HasSpawnCallValue As Boolean = False Implements Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _FragmentFieldID As Integer? = Nothing
        Public Property FragmentFieldID As Integer?
            Get
                Return _FragmentFieldID
            End Get
            Set(value As Integer?)
                _FragmentFieldID = value
                ' Setting a non-null ID flags a spawn value, and setting Nothing afterwards leaves
                ' the flag True.
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property

    End Class
End Namespace
