' Collects the record identifiers passed to the editor when it is opened. HasSpawnCallValue
' records whether any identifier was supplied.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxSelfEmploymentVehicle_NonUS.Editor
    Public Class SpawnParameters : Implements ISpawnParameters

        ''' <summary>
        ''' Neither flag is reset by this class. HasVisibleFilterSpawnCallValue is never set here,
        ''' so it stays False unless assigned from outside.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _TaxReturnID As Integer? = Nothing
        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set
                _TaxReturnID = Value

                ' The flag is sticky: setting TaxReturnID to 5 and then to Nothing leaves
                ' HasSpawnCallValue True. Assigning Nothing never clears it, and the other two
                ' setters behave the same way.
                If Value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property

        Private _TaxSelfEmploymentID As Integer? = Nothing
        Public Property TaxSelfEmploymentID As Integer?
            Get
                Return _TaxSelfEmploymentID
            End Get
            Set
                _TaxSelfEmploymentID = Value

                If Value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property

        Private _TaxSelfEmploymentVehicleID As Integer? = Nothing
        Public Property TaxSelfEmploymentVehicleID As Integer?
            Get
                Return _TaxSelfEmploymentVehicleID
            End Get
            Set
                _TaxSelfEmploymentVehicleID = Value

                If Value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property

    End Class
End Namespace
