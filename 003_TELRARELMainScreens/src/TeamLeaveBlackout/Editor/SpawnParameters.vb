Option Explicit On
Option Strict On
Option Infer On

Imports RalnoRo.WinForms.Interfaces

Namespace TeamLeaveBlackout.Editor

'Class to hold the values passed in to the screen when launched
Public Class SpawnParameters

    Implements ISpawnParameters

#Region "Spawn Parameters"

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    'Fields that control the screen behaviors
    Private _TeamLeaveBlackoutID As Integer? = Nothing
    ''' <summary>
    ''' Setting a value flags the screen as launched with a call value. Setting Nothing later never
    ''' clears that flag once it has been raised.
    ''' </summary>
    Public Property TeamLeaveBlackoutID As Integer?
        Get
            Return _TeamLeaveBlackoutID
        End Get
        Set(ByVal value As Integer?)
            _TeamLeaveBlackoutID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

#End Region

End Class

End Namespace
