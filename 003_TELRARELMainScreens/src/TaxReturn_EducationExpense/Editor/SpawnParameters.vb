Option Strict On

Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_EducationExpense.Editor
    Public Class SpawnParameters : Implements ISpawnParameters
        ''' <summary>
        ''' Holds the optional tax return ID; Nothing means none was given, and only the constructor
        ''' and the TaxReturnID setter assign it.
        ''' </summary>
        Private _TaxReturnID As Integer?

        ''' <summary>
        ''' Starts with both flags False and no ID, so a new instance reports no spawn values until
        ''' TaxReturnID gets one.
        ''' </summary>
        Public Sub New()
            Me.HasSpawnCallValue = False
            Me.HasVisibleFilterSpawnCallValue = False
            _TaxReturnID = Nothing
        End Sub
        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' Within this class only the constructor assigns this flag; TaxReturnID never touches it.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(value As Integer?)
                ' Setting a value marks the spawn call as having one. Setting Nothing later never
                ' clears the flag.
                _TaxReturnID = value
                If value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property
    End Class

End Namespace
