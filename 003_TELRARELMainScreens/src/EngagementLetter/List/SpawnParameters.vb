' Carries optional starting values for opening the engagement letter list. Setting CalendarYear or
' ClientID to a value raises both flags.
Namespace EngagementLetter.List

Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters


    ''' <summary>
    ''' Starts False. The setters below only ever set it to True, never back to False.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False _
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue


    Private _CalendarYear As Integer? = Nothing
    Public Property CalendarYear As Integer?
        Get
            Return _CalendarYear
        End Get
        Set(value As Integer?)
            ' The value is stored before the flags are checked. Assigning Nothing after a real
            ' value clears the stored value, but both flags stay True.
            _CalendarYear = value

            If value.HasValue Then
                Me.HasSpawnCallValue = True
            End If

            If value.HasValue Then
                Me.HasVisibleFilterSpawnCallValue = True
            End If

        End Set
    End Property

    Private _ClientID As Integer? = Nothing
    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set(value As Integer?)
            ' Follows the same rule as CalendarYear: any non-null ClientID marks the spawn call as
            ' carrying a visible filter value.
            _ClientID = value

            If value.HasValue Then
                Me.HasSpawnCallValue = True
            End If

            If value.HasValue Then
                Me.HasVisibleFilterSpawnCallValue = True
            End If

        End Set
    End Property

End Class

End Namespace
