Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_USStudentLoan.Editor

    ''' <summary>
    ''' Holds a tax return ID passed through ISpawnParameters, with flags telling whether a spawn
    ''' value was supplied.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters
        ''' <summary>
        ''' Starts False; within this class only the TaxReturnID setter raises it, and nothing here
        ''' lowers it again.
        ''' </summary>
        Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' No code in this class sets this flag, so it stays False unless a caller assigns it.
        ''' </summary>
        Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
        Private _TaxReturnID As Integer? = Nothing
        ''' <summary>
        ''' Setting a non-null TaxReturnID marks a spawn value. Setting Nothing afterwards leaves
        ''' HasSpawnCallValue True.
        ''' </summary>
        Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(value As Integer?)
                ' Storing Nothing still clears the ID, so the flag alone cannot show whether an ID
                ' is currently present.
                _TaxReturnID = value
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property
    End Class

End Namespace
