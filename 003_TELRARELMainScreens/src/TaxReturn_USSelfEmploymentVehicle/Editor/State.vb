' Holds a read-only snapshot of three flags that BusinessLogic.GetState reads from the screen
' fields; RefreshState and RefreshState_Grid hide the add button, the grid or the edit column when
' a flag is True.
Namespace TaxReturn_USSelfEmploymentVehicle.Editor

Public Structure State

    Private _HasNoTaxSelfEmploymentVehicle_US As Boolean
    Private _IsNotValidNationality As Boolean
    Private _TaxReturnStatusID_IsFinal As Boolean

    Public ReadOnly Property HasNoTaxSelfEmploymentVehicle_US As Boolean
        Get
            Return _HasNoTaxSelfEmploymentVehicle_US
        End Get
    End Property

    Public ReadOnly Property IsNotValidNationality As Boolean
        Get
            Return _IsNotValidNationality
        End Get
    End Property

    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
        Get
            Return _TaxReturnStatusID_IsFinal
        End Get
    End Property

    ''' <summary>
    ''' The constructor is the only way to set the flags; the default instance has all three False,
    ''' which hides nothing.
    ''' </summary>
    Public Sub New(ByVal HasNoTaxSelfEmploymentVehicle_US As Boolean, ByVal IsNotValidNationality As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
        _HasNoTaxSelfEmploymentVehicle_US = HasNoTaxSelfEmploymentVehicle_US
        _IsNotValidNationality = IsNotValidNationality
        _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

End Structure

End Namespace
