Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_BankAccount.Editor
Public Class SpawnParameters : Implements ISpawnParameters

#Region "ISpawnParameters Implementation"
    ''' <summary>
    ''' Starts False; among the members shown, only the TaxReturnID setter sets it True, so it stays
    ''' False until a tax return ID is assigned.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' Nothing in this class sets this flag, so it keeps its False default unless a caller assigns
    ''' it.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
#End Region

    ''' <summary>
    ''' Any non-Nothing value sets HasSpawnCallValue; setting Nothing later does not reset it to
    ''' False.
    ''' </summary>
    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(value As Integer?)
            _TaxReturnID = value
            ' Example: assigning 42 and then Nothing leaves TaxReturnID empty while
            ' HasSpawnCallValue remains True.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property
    Private _TaxReturnID As Integer? = Nothing

End Class
End Namespace
