' Immutable pair of Add and Edit flags, fixed at construction and exposed only through read-only
' properties; nothing stops both being True.
Namespace QualityDesc.Editor

Public Structure State

    Private _Add As Boolean
    Private _Edit As Boolean

    Public ReadOnly Property Add() As Boolean
        Get
            Return _Add
        End Get
    End Property

    Public ReadOnly Property Edit() As Boolean
        Get
            Return _Edit
        End Get
    End Property

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)

        _Add = Add

        _Edit = Edit

    End Sub

End Structure

End Namespace
