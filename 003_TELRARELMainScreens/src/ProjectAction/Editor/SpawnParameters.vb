' Holds the values passed when the project action editor is spawned; assigning a non-null
' ProjectID also marks that a spawn call value is present.
Imports RalnoRo.WinForms.Interfaces

Namespace ProjectAction.Editor
    Public Class SpawnParameters
        Implements ISpawnParameters

#Region "Properties"

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        ' Primary key data
        Public Property ProjectID As Integer?
            Set(value As Integer?)
                _ProjectID = value
                ' Only a non-null value sets the flag, and this setter never clears it, so
                ' assigning Nothing afterwards leaves HasSpawnCallValue True.
                If value IsNot Nothing Then
                    HasSpawnCallValue = True
                End If
            End Set
            Get
                Return _ProjectID
            End Get
        End Property

#End Region

#Region "Private Properties"

        Private _ProjectID As Integer? = Nothing

#End Region

    End Class

End Namespace
