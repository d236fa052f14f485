' Carries the optional calendar year and client ID passed when the client price list is spawned,
' with two flags for the interface. Both flags start False and both values empty. Assigning a
' value to either property raises both flags.
Namespace ClientPrice.List
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Private _CalendarYear As Integer?
        Private _ClientID As Integer?

        Sub New()
            Me.HasSpawnCallValue = False
            Me.HasVisibleFilterSpawnCallValue = False
            _CalendarYear = Nothing
            _ClientID = Nothing
        End Sub

        Public Property HasSpawnCallValue As Boolean _
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean _
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Public Property CalendarYear As Integer?
            Get
                Return _CalendarYear
            End Get
            Set(value As Integer?)
                _CalendarYear = value
                ' Assigning Nothing stores it but leaves the flags as they were, so a flag raised
                ' by an earlier value stays True. For example, setting 2020 and then Nothing
                ' leaves CalendarYear empty but HasSpawnCallValue still True.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
                If value.HasValue Then
                    HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

        Public Property ClientID As Integer?
            Get
                Return _ClientID
            End Get
            Set(value As Integer?)
                _ClientID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
                If value.HasValue Then
                    HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

    End Class
End Namespace
