Namespace TaxReturn_Client.Editor

    ''' <summary>
    ''' Immutable flag set. Values come only through the constructor, and New State() leaves every
    ''' flag False.
    ''' </summary>
    Public Structure State

        ''' <summary>
        ''' The underscored backing fields are written only in the constructor. Because State is a
        ''' structure, each copy holds its own flags, and changing one means building a new State
        ''' with all five values.
        ''' </summary>
        Private _Add As Boolean
        Public ReadOnly Property Add As Boolean
            Get
                Return _Add
            End Get
        End Property

        Private _Edit As Boolean
        Public ReadOnly Property Edit As Boolean
            Get
                Return _Edit
            End Get
        End Property

        ''' <summary>
        ''' This flag is stored apart from HasProformaData, and nothing here checks that True here
        ''' comes with True there, so callers supply a consistent pair.
        ''' </summary>
        Private _HasProformaAndIsNotDefaultSocialSecurityNo As Boolean
        Public ReadOnly Property HasProformaAndIsNotDefaultSocialSecurityNo As Boolean
            Get
                Return _HasProformaAndIsNotDefaultSocialSecurityNo
            End Get
        End Property

        Private _HasProformaData As Boolean
        Public ReadOnly Property HasProformaData As Boolean
            Get
                Return _HasProformaData
            End Get
        End Property


        ''' <summary>
        ''' Add, Edit and this flag are likewise independent, so any mix, including Add and Edit
        ''' both True, can be built.
        ''' </summary>
        Private _TaxReturnStatusID_IsFinal As Boolean
        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
            Get
                Return _TaxReturnStatusID_IsFinal
            End Get
        End Property


        ''' <summary>
        ''' All five parameters are Boolean, so swapped arguments still compile. Callers must keep
        ''' this order.
        ''' </summary>
        Public Sub New(
            Add As Boolean,
            Edit As Boolean,
            HasProformaAndIsNotDefaultSocialSecurityNo As Boolean,
            HasProformaData As Boolean,
            TaxReturnStatusID_IsFinal As Boolean)

            ' Each parameter has the same name as a Get-only property, so the values go into the
            ' underscored fields instead.
            Me._Add = Add
            Me._Edit = Edit
            Me._HasProformaAndIsNotDefaultSocialSecurityNo = HasProformaAndIsNotDefaultSocialSecurityNo
            Me._HasProformaData = HasProformaData
            Me._TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        End Sub


    End Structure

End Namespace
