' Carries the IDs passed when the tax FBAR editor is spawned, and flags through HasSpawnCallValue
' whether any ID was supplied.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxFBAR.Editor

Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' The ID setters set this to True but never back to False, so assigning Nothing later leaves
    ''' it True.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxFBARID As Integer? = Nothing
    Public Property TaxFBARID As Integer?
        Get
            Return _TaxFBARID
        End Get
        Set(value As Integer?)
            _TaxFBARID = value
            ' Only a value with HasValue marks the call as carrying a value; assigning Nothing
            ' just clears the stored ID.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _TaxReturnID As Integer? = Nothing
    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(value As Integer?)
            _TaxReturnID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class

End Namespace
