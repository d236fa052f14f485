Imports RalnoRo.WinForms.Interfaces

Namespace Project_Copy.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Sub New()

        ' Both flags start False, so a new instance reports no spawn value until ClientID gets a
        ' non-null value or a caller sets a flag directly.
        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False

    End Sub

    ''' <summary>
    ''' A non-null ClientID marks a spawn value. Setting Nothing later leaves HasSpawnCallValue
    ''' True.
    ''' </summary>
    Private _ClientID As Integer? = Nothing
    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set(value As Integer?)
            _ClientID = value
            ' Only a direct write to HasSpawnCallValue can clear this flag again.
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property

    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' No code in this class ever sets this flag.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
End Class
End Namespace
