' Immutable snapshot of the screen's add and edit mode flags together with the nationality and
' final-status flags. The constructor writes the backing fields of the read-only auto properties
' directly.
Option Explicit On
Option Infer Off

Namespace TaxReturn_USCapitalGainNonProperty.Editor
  Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    Public Sub New(Add As Boolean, Edit As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean)

      Me._Add = Add
      Me._Edit = Edit
      Me._IsNotValidNationality = IsNotValidNationality
      Me._TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal

    End Sub

  End Structure
End Namespace
