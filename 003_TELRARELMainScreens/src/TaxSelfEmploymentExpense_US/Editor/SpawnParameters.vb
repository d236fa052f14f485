' Carries the optional IDs passed when this editor is opened from another screen.
' HasSpawnCallValue records whether any of the three was given a value.
Namespace TaxSelfEmploymentExpense_US.Editor
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Setting any ID to a non-Nothing value turns this on, and no setter ever turns it off.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxReturnID As Integer? = Nothing
    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get

        Set(ByVal value As Integer?)
            _TaxReturnID = value

            ' The flag is sticky. Set TaxReturnID to 5 and then to Nothing, and the flag stays
            ' True.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

    Private _TaxSelfEmploymentExpenseID As Integer? = Nothing
    Public Property TaxSelfEmploymentExpenseID As Integer?
        Get
            Return _TaxSelfEmploymentExpenseID
        End Get

        Set(ByVal value As Integer?)
            _TaxSelfEmploymentExpenseID = value

            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

    Private _TaxSelfEmploymentID As Integer? = Nothing
    Public Property TaxSelfEmploymentID As Integer?
        Get
            Return _TaxSelfEmploymentID
        End Get

        Set(ByVal value As Integer?)
            _TaxSelfEmploymentID = value

            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
