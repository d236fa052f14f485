' State is an immutable value that records the editor's current conditions: add or edit mode,
' nationality validity, whether the residential country is US, whether the tax return status is
' final, and whether the version number equals 1.
Namespace TaxReturn_ResidentialAddress.Editor
Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean

    Public ReadOnly Property ResidentialCountryID_IsNotUS As Boolean
    Public ReadOnly Property ResidentialCountryID_IsUS As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Public ReadOnly Property VersionNoEquals1 As Boolean

    ''' <summary>
    ''' Arguments map one-to-one onto the same-named properties. The IsUS and IsNotUS flags are
    ''' stored independently, so nothing here keeps them opposite.
    ''' </summary>
    Public Sub New(Add As Boolean,
                   Edit As Boolean,
                   IsNotValidNationality As Boolean,
                   ResidentialCountryID_IsNotUS As Boolean,
                   ResidentialCountryID_IsUS As Boolean,
                   TaxReturnStatusID_IsFinal As Boolean,
                   VersionNoEquals1 As Boolean)

        Me.Add = Add
        Me.Edit = Edit
        Me.IsNotValidNationality = IsNotValidNationality

        Me.ResidentialCountryID_IsNotUS = ResidentialCountryID_IsNotUS
        Me.ResidentialCountryID_IsUS = ResidentialCountryID_IsUS
        Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal

        Me.VersionNoEquals1 = VersionNoEquals1


    End Sub

End Structure
End Namespace
