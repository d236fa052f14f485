' Holds seven read-only flags describing the editor's mode and record conditions, such as add or
' edit, a final return status and a version number above one. Values are fixed by the constructor,
' where the Me qualifier assigns each property from the parameter of the same name.
Namespace TaxReturn_LifeInsurance.Editor
Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property LifeInsuranceTypeID_IsNotWholeLife As Boolean
    Public ReadOnly Property LifeInsuranceYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Public ReadOnly Property VersionNo_GreaterThan1 As Boolean

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal IsNotValidNationality As Boolean, ByVal LifeInsuranceTypeID_IsNotWholeLife As Boolean, ByVal LifeInsuranceYNAnswerID_IsNotYes As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean, ByVal VersionNo_GreaterThan1 As Boolean)

        Me.Add = Add
        Me.Edit = Edit
        Me.IsNotValidNationality = IsNotValidNationality
        Me.LifeInsuranceTypeID_IsNotWholeLife = LifeInsuranceTypeID_IsNotWholeLife
        Me.LifeInsuranceYNAnswerID_IsNotYes = LifeInsuranceYNAnswerID_IsNotYes
        Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        Me.VersionNo_GreaterThan1 = VersionNo_GreaterThan1

    End Sub
End Structure
End Namespace
