' Immutable add/edit flags; BusinessLogic.GetState always sets exactly one of them true.
Option Explicit On
Option Infer Off

Namespace TaxCapitalGainPropertyRentalPeriod.Editor
Public Structure State

  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean

  Public Sub New(Add As Boolean, Edit As Boolean)
    _Add = Add
    _Edit = Edit
  End Sub

End Structure
End Namespace
