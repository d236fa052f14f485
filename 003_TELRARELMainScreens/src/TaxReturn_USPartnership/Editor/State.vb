' Immutable bundle of six Boolean flags, set once through the constructor and exposed through
' read-only properties; nothing in it derives or checks the values.
Namespace TaxReturn_USPartnership.Editor

  Public Structure State

    ''' <summary>
    ''' Each argument is stored unchanged in the matching private field; a State created without
    ''' this constructor, as the structure's default, has every flag False.
    ''' </summary>
    Public Sub New(Add As Boolean, Edit As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean, USPartnershipYNAnswerID_IsNotYes As Boolean, VersionNoEquals1 As Boolean)

      _Add = Add
      _Edit = Edit
      _IsNotValidNationality = IsNotValidNationality
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
      _USPartnershipYNAnswerID_IsNotYes = USPartnershipYNAnswerID_IsNotYes
      _VersionNoEquals1 = VersionNoEquals1

    End Sub


    Private _Add As Boolean
    Public ReadOnly Property Add() As Boolean
      Get
        Return _Add
      End Get
    End Property

    Private _Edit As Boolean
    Public ReadOnly Property Edit() As Boolean
      Get
        Return _Edit
      End Get
    End Property


    Private _IsNotValidNationality As Boolean
    Public ReadOnly Property IsNotValidNationality() As Boolean
      Get
        Return _IsNotValidNationality
      End Get
    End Property


    Private _TaxReturnStatusID_IsFinal As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal() As Boolean
      Get
        Return _TaxReturnStatusID_IsFinal
      End Get
    End Property


    Private _USPartnershipYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property USPartnershipYNAnswerID_IsNotYes() As Boolean
      Get
        Return _USPartnershipYNAnswerID_IsNotYes
      End Get
    End Property

    Private _VersionNoEquals1 As Boolean
    Public ReadOnly Property VersionNoEquals1() As Boolean
      Get
        Return _VersionNoEquals1
      End Get
    End Property

  End Structure

End Namespace
