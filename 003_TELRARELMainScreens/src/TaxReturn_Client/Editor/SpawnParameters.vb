' Holds an optional tax return ID together with two flags, and assigning a non-null ID also raises
' the flag that reports a spawn value is present.
Namespace TaxReturn_Client.Editor
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ' ========================================= Begin: SpawnParameters Parameters.
        Public Property HasSpawnCallValue As Boolean = False _
                   Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        ''' <summary>
        ''' No member of this class changes this flag, so it stays False unless set from outside.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False _
            Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _TaxReturnID As System.Nullable(Of Integer) = Nothing
        Public Property TaxReturnID() As System.Nullable(Of Integer)
            Get
                Return _TaxReturnID
            End Get

            Set(ByVal value As System.Nullable(Of Integer))
                _TaxReturnID = value
                ' This flag is only ever raised here, never cleared, so setting 42 and then
                ' Nothing leaves HasSpawnCallValue True while TaxReturnID is Nothing.
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
        End Property

        ' ========================================= End: SpawnParameters Parameters.
    End Class
End Namespace
