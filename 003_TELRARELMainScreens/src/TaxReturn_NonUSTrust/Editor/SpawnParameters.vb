Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_NonUSTrust.Editor

    ''' <summary>
    ''' Holds optional spawn arguments, with flags that let a caller tell a supplied TaxReturnID
    ''' from an unset one.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' This class only sets it in the constructor, so it stays False unless a caller assigns
        ''' it.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        ''' <summary>
        ''' A value sets HasSpawnCallValue. Setting Nothing afterwards does not clear the flag.
        ''' </summary>
        Public Property TaxReturnID As Integer?
            Set(value As Integer?)
                _TaxReturnID = value
                If value.HasValue = True Then HasSpawnCallValue = True
            End Set
            Get
                Return _TaxReturnID
            End Get
        End Property
        Private _TaxReturnID As Integer? = Nothing

        Public Sub New()
            MyBase.New()
            ' A new instance reports no spawn values; assigning TaxReturnID = 5 later makes
            ' HasSpawnCallValue True.
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False
        End Sub

    End Class

End Namespace
