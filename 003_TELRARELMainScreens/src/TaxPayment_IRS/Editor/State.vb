' Holds five read-only flags that are set once through the constructor. They record add or edit
' mode and conditions on spouse inclusion, the tax return status and the version number. As a
' structure, it is copied by value.
Option Infer Off
Option Explicit On
Option Strict On

Namespace TaxPayment_IRS.Editor
    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property InclSpouse_IsNo As Boolean
        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
        Public ReadOnly Property VersionNoEquals1 As Boolean

        ''' <summary>
        ''' The arguments map one to one onto the properties in the same order. A default State has
        ''' all five flags False.
        ''' </summary>
        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal InclSpouse_IsNo As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean, ByVal VersionNoEquals1 As Boolean)
            Me.Add = Add
            Me.Edit = Edit
            Me.InclSpouse_IsNo = InclSpouse_IsNo
            Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
            Me.VersionNoEquals1 = VersionNoEquals1
        End Sub
    End Structure

End Namespace
