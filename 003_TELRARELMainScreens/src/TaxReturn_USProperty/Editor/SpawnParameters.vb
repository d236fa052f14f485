' Carries the values passed when the editor is opened. Assigning TaxReturnID a value also marks
' that a spawn value was supplied.
#Region " Imports "

Imports RalnoRo.WinForms.Interfaces

#End Region

Namespace TaxReturn_USProperty.Editor

Public Class SpawnParameters
  Implements ISpawnParameters

#Region " Properties "

  Public Property HasSpawnCallValue As Boolean = Nothing Implements ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = Nothing Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

  'Custom Properties
  Private _TaxReturnID As Integer? = Nothing
  Public Property TaxReturnID As Integer?
    Get
      Return _TaxReturnID
    End Get
    Set(Value As Integer?)
      _TaxReturnID = Value
      ' Setting Nothing later leaves HasSpawnCallValue as it was. The flag is never reset here.
      If Value.HasValue Then
        Me.HasSpawnCallValue = True
      End If
    End Set
  End Property

#End Region

End Class
End Namespace
