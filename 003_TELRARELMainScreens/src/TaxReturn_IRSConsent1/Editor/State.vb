' Immutable set of four flags named for add mode, edit mode, a final tax return status and a
' version number below 3.
Namespace TaxReturn_IRSConsent1.Editor

    Public Structure State

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
        Public ReadOnly Property VersionNo_LessThan3 As Boolean

        ''' <summary>
        ''' Assigns the backing fields directly because the read-only properties have no setters.
        ''' </summary>
        Public Sub New(Add As Boolean, Edit As Boolean, TaxReturnStatusID_IsFinal As Boolean, VersionNo_LessThan3 As Boolean)
            _Add = Add
            _Edit = Edit
            _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
            _VersionNo_LessThan3 = VersionNo_LessThan3
        End Sub

    End Structure

End Namespace
