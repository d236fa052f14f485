' Carries optional record IDs handed to the tax self-employment editor when it is opened, through
' the ISpawnParameters contract. Assigning a value to either ID raises HasSpawnCallValue, so
' callers can check one flag instead of testing each ID.
Imports TELRAREL.Common.BusinessLogicLayer.DTO
Imports RalnoRo.WinForms.Interfaces

Namespace TaxSelfEmployment_US.Editor

    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Starts False, so a new instance reports no spawn values until an ID is assigned.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _TaxReturnID As Integer? = Nothing
        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(value As Integer?)
                _TaxReturnID = value
                ' The flag is only ever raised here; assigning Nothing later leaves it True.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _TaxSelfEmploymentID As Integer? = Nothing
        Public Property TaxSelfEmploymentID As Integer?
            Get
                Return _TaxSelfEmploymentID
            End Get
            Set(value As Integer?)
                _TaxSelfEmploymentID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
