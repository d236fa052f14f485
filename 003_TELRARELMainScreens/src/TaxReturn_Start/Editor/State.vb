' An immutable bundle of ten Boolean flags describing the screen's current condition, all fixed
' when the structure is built.
Option Strict On
Option Explicit On
Option Infer Off

Namespace TaxReturn_Start.Editor
Public Structure State
  ''' <summary>
  ''' Every argument is a Boolean passed by position, so two swapped arguments still compile.
  ''' Callers must follow this exact order.
  ''' </summary>
  Public Sub New(Add As Boolean, CopyFromYNAnswerID_IsNotYes As Boolean, Edit As Boolean, HasNoClientID As Boolean, ProformaYNAnswerID_IsNotYes As Boolean, TaxReturnStatusID_IsFinal As Boolean, TaxYear_HasNoCopyableTaxReturn As Boolean, TaxYear_HasNoProforma As Boolean, TaxYear_HasProforma As Boolean, VersionNo_GreaterThan2 As Boolean)
    Me.Add = Add
    Me.CopyFromYNAnswerID_IsNotYes = CopyFromYNAnswerID_IsNotYes
    Me.Edit = Edit
    Me.HasNoClientID = HasNoClientID
    Me.ProformaYNAnswerID_IsNotYes = ProformaYNAnswerID_IsNotYes
    Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    Me.TaxYear_HasNoCopyableTaxReturn = TaxYear_HasNoCopyableTaxReturn
    Me.TaxYear_HasNoProforma = TaxYear_HasNoProforma
    Me.TaxYear_HasProforma = TaxYear_HasProforma
    Me.VersionNo_GreaterThan2 = VersionNo_GreaterThan2
  End Sub
  ''' <summary>
  ''' Read-only auto-properties that can only be assigned in the constructor. Paired flags such as
  ''' TaxYear_HasProforma and TaxYear_HasNoProforma are stored separately, and nothing forces them
  ''' to be opposites.
  ''' </summary>
  Public ReadOnly Property Add() As Boolean
  Public ReadOnly Property CopyFromYNAnswerID_IsNotYes() As Boolean
  Public ReadOnly Property Edit() As Boolean
  Public ReadOnly Property HasNoClientID() As Boolean
  Public ReadOnly Property ProformaYNAnswerID_IsNotYes() As Boolean
  Public ReadOnly Property TaxReturnStatusID_IsFinal() As Boolean
  Public ReadOnly Property TaxYear_HasNoCopyableTaxReturn() As Boolean
  Public ReadOnly Property TaxYear_HasNoProforma() As Boolean
  Public ReadOnly Property TaxYear_HasProforma() As Boolean
  Public ReadOnly Property VersionNo_GreaterThan2() As Boolean
End Structure
End Namespace
