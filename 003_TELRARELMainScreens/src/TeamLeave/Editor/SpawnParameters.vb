' Holds the optional team-leave ID passed to the editor when it is spawned, and records through
' HasSpawnCallValue whether such a value was supplied.
Namespace TeamLeave.Editor
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue


        Private _TeamLeaveID As Integer? = Nothing
        Public Property TeamLeaveID As Integer?
            Get
                Return _TeamLeaveID
            End Get
            Set(ByVal value As Integer?)
                _TeamLeaveID = value

                ' Assigning Nothing never clears the flag, so after any non-null ID it stays True.
                If value IsNot Nothing Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property
    End Class

End Namespace
