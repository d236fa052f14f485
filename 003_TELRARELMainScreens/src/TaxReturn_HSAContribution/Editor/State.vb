' Holds five Boolean flags describing the editor: add or edit mode, whether the contribution
' answer is not Yes, whether nationality is not valid, and whether the tax return status is final.
' The values are set once through the constructor and exposed only by read-only properties.
' Because State is a Structure, assigning it copies all five values. A default State created
' without arguments has every flag False.
#Region "Imports"

Imports RalnoRo.WinForms.Constants

#End Region

Namespace TaxReturn_HSAContribution.Editor

    Public Structure State

#Region "Constructor"

        ''' <summary>
        ''' All five arguments are Booleans taken by position, so swapping two of them still
        ''' compiles; passing them by name keeps each flag in its place.
        ''' </summary>
        Public Sub New(
            Add As Boolean,
            Edit As Boolean,
            HSAContributionYNAnswerID_IsNotYes As Boolean,
            IsNotValidNationality As Boolean,
            TaxReturnStatusID_IsFinal As Boolean)

            _Add = Add
            _Edit = Edit

            _HSAContributionYNAnswerID_IsNotYes = HSAContributionYNAnswerID_IsNotYes
            _IsNotValidNationality = IsNotValidNationality
            _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal

        End Sub

#End Region

#Region "Variables"

        Private _Add As Boolean
        Private _Edit As Boolean

        Private _HSAContributionYNAnswerID_IsNotYes As Boolean
        Private _IsNotValidNationality As Boolean
        Private _TaxReturnStatusID_IsFinal As Boolean

#End Region

#Region "Public Properties"

        ReadOnly Property Add As Boolean
            Get
                Return Me._Add
            End Get
        End Property
        ReadOnly Property Edit As Boolean
            Get
                Return Me._Edit
            End Get
        End Property

        ReadOnly Property HSAContributionYNAnswerID_IsNotYes As Boolean
            Get
                Return Me._HSAContributionYNAnswerID_IsNotYes
            End Get
        End Property
        ReadOnly Property IsNotValidNationality As Boolean
            Get
                Return Me._IsNotValidNationality
            End Get
        End Property
        ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
            Get
                Return Me._TaxReturnStatusID_IsFinal
            End Get
        End Property

#End Region

    End Structure

End Namespace
