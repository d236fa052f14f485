' Holds four Boolean flags that are set once through the constructor and exposed by read-only
' properties; nothing in the structure changes them afterwards.
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_USStudentLoan.Editor

#Region " State "

    ''' <summary>
    ''' Being a structure, a State made without calling the constructor has all four flags False.
    ''' </summary>
    Public Structure State

#Region " Private "

        Private ReadOnly _Add As Boolean
        Private ReadOnly _Edit As Boolean
        Private ReadOnly _IsNotValidNationality As Boolean
        Private ReadOnly _TaxReturnStatusID_IsFinal As Boolean

#End Region

#Region " Public Properties "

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

        Public ReadOnly Property IsNotValidNationality() As Boolean
            Get
                Return _IsNotValidNationality
            End Get
        End Property

        Public ReadOnly Property TaxReturnStatusID_IsFinal() As Boolean
            Get
                Return _TaxReturnStatusID_IsFinal
            End Get
        End Property

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Arguments go in the same order as the fields. Add and Edit are stored separately, so
        ''' nothing here stops both from being True or both False.
        ''' </summary>
        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal IsNotValidNationality As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
            _Add = Add
            _Edit = Edit
            _IsNotValidNationality = IsNotValidNationality
            _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        End Sub

#End Region

    End Structure

#End Region

End Namespace
