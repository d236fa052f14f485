' Carries the IDs handed to the editor when it is opened. Giving any ID a value flags
' HasSpawnCallValue, so the caller can tell that the editor was opened with a target record or
' context rather than empty.
Option Explicit On
Option Strict On
Option Compare Binary
Option Infer Off

Imports TELRAREL.Common
Imports RalnoRo.WinForms.Interfaces

Namespace TaxSelfEmploymentExpense_NonUS.Editor
Public Class SpawnParameters : Implements ISpawnParameters

    ''' <summary>
    ''' Only the ID setters raise this flag, and they never lower it: setting an ID back to Nothing
    ''' leaves it True. Nothing in this class sets the visible-filter flag.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxReturnID As Integer? = Nothing
    Public Property TaxReturnID() As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(ByVal Value As Integer?)
            _TaxReturnID = Value
            ' A Nothing assignment stores the value but leaves the flag as it was.
            If Value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _TaxSelfEmploymentExpenseID As Integer? = Nothing
    Public Property TaxSelfEmploymentExpenseID() As Integer?
        Get
            Return _TaxSelfEmploymentExpenseID
        End Get
        Set(ByVal Value As Integer?)
            _TaxSelfEmploymentExpenseID = Value
            If Value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _TaxSelfEmploymentID As Integer? = Nothing
    Public Property TaxSelfEmploymentID() As Integer?
        Get
            Return _TaxSelfEmploymentID
        End Get
        Set(ByVal Value As Integer?)
            _TaxSelfEmploymentID = Value
            If Value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class
End Namespace
