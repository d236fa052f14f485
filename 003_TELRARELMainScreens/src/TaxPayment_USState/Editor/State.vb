Namespace TaxPayment_USState.Editor
''' <summary>
''' Snapshot of the flags that decide screen state. Every value is fixed in the constructor and
''' cannot change afterwards.
''' </summary>
Public Structure State

#Region "Property Decelerations"

    ''' <summary>
    ''' Add and Edit are stored separately, and the constructor accepts any combination, including
    ''' both True or both False.
    ''' </summary>
    Public ReadOnly Property Add As Boolean

    Public ReadOnly Property Edit As Boolean

    ''' <summary>
    ''' These flags carry results the caller has already worked out; the structure tests nothing
    ''' itself.
    ''' </summary>
    Public ReadOnly Property InclSpouse_IsNo As Boolean

    Public ReadOnly Property TaxPaymentTypeID_IsNotPayment As Boolean

    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    Public ReadOnly Property VersionNoEquals1 As Boolean

#End Region

#Region "Constructor"

    ''' <summary>
    ''' As a Structure it also has a default value with no arguments, in which every flag is False.
    ''' </summary>
    Public Sub New(
            Add As Boolean,
            Edit As Boolean,
            InclSpouse_IsNo As Boolean,
            TaxPaymentTypeID_IsNotPayment As Boolean,
            TaxReturnStatusID_IsFinal As Boolean,
            VersionNoEquals1 As Boolean)

        ' Me is needed because each parameter has the same name as its property; a bare "Add =
        ' Add" would assign the parameter to itself.
        Me.Add = Add
        Me.Edit = Edit
        Me.InclSpouse_IsNo = InclSpouse_IsNo
        Me.TaxPaymentTypeID_IsNotPayment = TaxPaymentTypeID_IsNotPayment
        Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        Me.VersionNoEquals1 = VersionNoEquals1
    End Sub

#End Region

End Structure
End Namespace
