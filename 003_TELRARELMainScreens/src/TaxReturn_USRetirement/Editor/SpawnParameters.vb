Namespace TaxReturn_USRetirement.Editor
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Starts False; the TaxReturnID setter turns it True whenever a non-Nothing ID is assigned,
    ''' for example TaxReturnID = 5.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' No code in this class sets it, so it stays False unless a caller assigns it.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
    
    ''' <summary>
    ''' Nothing means no tax return ID has been given.
    ''' </summary>
    Private _TaxReturnID As Integer? = Nothing

    Public Property TaxReturnID As Integer?
        Get
            Return Me._TaxReturnID
        End Get
        Set(value As Integer?)
            ' The field is stored before the Nothing check, so assigning Nothing still clears the
            ' ID.
            Me._TaxReturnID = value
            ' Assigning Nothing leaves HasSpawnCallValue as it was, so once set True it stays
            ' True.
            If value Is Nothing Then Return
            Me.HasSpawnCallValue = True
        End Set
    End Property
    
End Class
End Namespace
