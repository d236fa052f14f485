' Carries the values passed in when the change-log editor is spawned, and records whether any such
' value arrived.
Imports RalnoRo

Namespace ChangeLog.Editor
    Public Class SpawnParameters : Implements WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        Private _ChangeLogID As Integer? = Nothing
        Public Property ChangeLogID As Integer?
            Get
                Return _ChangeLogID
            End Get
            Set(value As Integer?)
                _ChangeLogID = value
                ' The flag is only ever raised, never lowered. For example, setting the ID to 5
                ' and then to Nothing leaves HasSpawnCallValue True while ChangeLogID is Nothing.
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property

    End Class
End Namespace
