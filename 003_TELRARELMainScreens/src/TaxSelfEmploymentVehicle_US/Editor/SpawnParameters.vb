' Carries the IDs passed when this editor is spawned. Assigning a non-Nothing ID to any of the
' three setters turns on HasSpawnCallValue, which lets a caller tell whether any spawn value
' arrived.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxSelfEmploymentVehicle_US.Editor
	Public Class SpawnParameters
        Implements ISpawnParameters
        ''' <summary>
        ''' Both flags start False. No setter in this class changes HasVisibleFilterSpawnCallValue.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
        Private _TaxReturnID As Int32? = Nothing
        Public Property TaxReturnID As Int32?
            Get
                Return _TaxReturnID
            End Get
            Set(ByVal value As Int32?)
                _TaxReturnID = value
                ' The flag only ever changes one way: setting the ID back to Nothing leaves
                ' HasSpawnCallValue True.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property
        Private _TaxSelfEmploymentID As Int32? = Nothing
        Public Property TaxSelfEmploymentID As Int32?
            Get
                Return _TaxSelfEmploymentID
            End Get
            Set(ByVal value As Int32?)
                _TaxSelfEmploymentID = value
                ' Same one-way rule as TaxReturnID: only a value with HasValue turns the flag on.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property
        Private _TaxSelfEmploymentVehicleID As Int32? = Nothing
        Public Property TaxSelfEmploymentVehicleID As Int32?
            Get
                Return _TaxSelfEmploymentVehicleID
            End Get
            Set(ByVal value As Int32?)
                _TaxSelfEmploymentVehicleID = value
                ' Any one of the three IDs is enough to turn the flag on.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property


	End Class
End Namespace
