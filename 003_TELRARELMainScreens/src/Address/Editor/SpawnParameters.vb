' Holds the address editor's spawn arguments. Assigning a non-null AddressID, or an IsUS of True,
' raises HasSpawnCallValue.
Imports RalnoRo.WinForms.Interfaces

Namespace Address.Editor
Public Class SpawnParameters : Implements ISpawnParameters
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
    Private _AddressID As Integer? = Nothing
    Private _IsUS As Boolean? = False

    Public Property AddressID As Integer?
        Get
            Return _AddressID
        End Get
        Set
            ' The flag is only ever set to True, never cleared. Setting AddressID to 5 and then
            ' back to Nothing leaves HasSpawnCallValue True.
            _AddressID = Value

            If Value.HasValue = True Then
                Me.HasSpawnCallValue = True
            End If
        End Set
    End Property

    Public Property IsUS As Boolean?
        Get
            Return _IsUS
        End Get
        Set
            _IsUS = Value

            If Value.HasValue = True Then
                ' Setting IsUS to False or Nothing leaves the flag as it was; only True sets it.
                Select Case Value.Value
                    Case True
                        Me.HasSpawnCallValue = True
                End Select
            End If
        End Set
    End Property
End Class
End Namespace
