' Carries the record IDs handed to the editor when it is opened. Giving either ID a value raises
' HasSpawnCallValue to True.
Namespace TaxAlimony_Received.Editor
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _TaxAlimonyID As Integer? = Nothing
        Private _TaxReturnID As Integer? = Nothing

        Public Property TaxAlimonyID As Integer?
            Get
                Return _TaxAlimonyID
            End Get
            Set(ByVal value As Integer?)
                _TaxAlimonyID = value
                ' Assigning Nothing later does not reset the flag to False, so once raised by an
                ' ID it stays raised.
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
        End Property
        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(ByVal value As Integer?)
                _TaxReturnID = value
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
        End Property
    End Class
End Namespace
