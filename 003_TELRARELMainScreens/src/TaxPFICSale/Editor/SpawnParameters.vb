' Carries the ID values passed when this editor is spawned, and flags whether any of them was
' supplied.
Imports RalnoRo.WinForms

Namespace TaxPFICSale.Editor

    Public Class SpawnParameters
        Implements Interfaces.ISpawnParameters

        ''' <summary>
        ''' Starts False, so a fresh instance means no spawn values were given.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _TaxPFICID As Integer? = Nothing
        Public Property TaxPFICID As Integer?
            Get
                Return _TaxPFICID
            End Get
            Set(value As Integer?)
                _TaxPFICID = value
                ' Setting either ID to a value sets this flag to True. Assigning Nothing leaves
                ' the flag as it was, so these setters never reset it to False.
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property

        Private _TaxPFICSaleID As Integer? = Nothing
        Public Property TaxPFICSaleID As Integer?
            Get
                Return _TaxPFICSaleID
            End Get
            Set(value As Integer?)
                _TaxPFICSaleID = value
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property

    End Class
End Namespace
