#Region " Option Statements "

Option Explicit On
Option Infer Off
Option Strict On

#End Region

Namespace TaxReturn_Health.Editor

  ''' <summary>
  ''' Immutable snapshot built by GetState and held by BusinessLogic. Its values are set only in the
  ''' constructor.
  ''' </summary>
  Public Structure State

    ''' <summary>
    ''' A boolean indicating if the screen is currently in add mode.
    ''' </summary>
    ''' <value>A boolean value.</value>
    ''' <remarks>True means in add mode.</remarks>
    Public ReadOnly Property Add As Boolean
      Get
        Return _Add
      End Get
    End Property
    Private ReadOnly _Add As Boolean

    ''' <summary>
    ''' A boolean indicating if the screen is currently in edit mode.
    ''' </summary>
    ''' <value>A boolean value.</value>
    ''' <remarks>True means in edit mode.</remarks>
    Public ReadOnly Property Edit As Boolean
      Get
        Return _Edit
      End Get
    End Property
    Private ReadOnly _Edit As Boolean

    ''' <summary>
    ''' When true, both the answer and Save become read-only.
    ''' </summary>
    Public ReadOnly Property IsNotValidNationality As Boolean
      Get
        Return _IsNotValidNationality
      End Get
    End Property
    Private ReadOnly _IsNotValidNationality As Boolean

    ''' <summary>
    ''' When true, both the answer and Save become read-only, independently of nationality.
    ''' </summary>
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
      Get
        Return _TaxReturnStatusID_IsFinal
      End Get
    End Property
    Private ReadOnly _TaxReturnStatusID_IsFinal As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean)


      Me._Add = Add
      Me._Edit = Edit
      Me._IsNotValidNationality = IsNotValidNationality
      Me._TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal

    End Sub

  End Structure

End Namespace
