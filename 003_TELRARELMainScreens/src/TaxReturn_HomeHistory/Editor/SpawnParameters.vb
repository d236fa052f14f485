' Carries the values passed when the editor is opened. Setting TaxReturnID to a value also raises
' HasSpawnCallValue, so callers never set that flag themselves.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_HomeHistory.Editor
    Public Class SpawnParameters : Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
        Private _TaxReturnID As Integer? = Nothing
        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(value As Integer?)
                _TaxReturnID = value
                ' Only a value switches the flag on. Assigning Nothing afterwards clears the ID
                ' but leaves HasSpawnCallValue True.
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
        End Property

    End Class
End Namespace
