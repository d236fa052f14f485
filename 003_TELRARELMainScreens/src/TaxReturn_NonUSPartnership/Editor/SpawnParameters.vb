Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_NonUSPartnership.Editor
    ''' <summary>
    ''' Carries the values that open this editor. The setter sets HasSpawnCallValue as soon as a
    ''' return ID is given.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters
#Region "ScreenType Variables"
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' Starts False and is never set by this class.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
        Private _TaxReturnID As Integer? = Nothing
        ''' <summary>
        ''' A non-null ID sets HasSpawnCallValue, and setting Nothing afterwards does not clear it.
        ''' </summary>
        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(value As Integer?)
                _TaxReturnID = value
                ' Any value with HasValue counts, including zero. Setting TaxReturnID to 0 still
                ' sets the flag to True.
                If value IsNot Nothing Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

#End Region
    End Class 'SpawnParameters
End Namespace
