' Carries the tax return key a caller passes when opening the editor, and flags that a spawn value
' was supplied.
Option Strict On

Imports RalnoRo.WinForms.Interfaces
Namespace TaxReturn_OtherInfo.Editor
Public Class SpawnParameters
  Implements ISpawnParameters

  Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

  Private _TaxReturnID As Integer? = Nothing
  Public Property TaxReturnID As Integer?
    Get
      Return _TaxReturnID
    End Get
    Set(value As Integer?)
      _TaxReturnID = value
      ' The flag only ever turns on here, so assigning Nothing later leaves HasSpawnCallValue
      ' True.
      If value IsNot Nothing Then
        HasSpawnCallValue = True
      End If
    End Set
  End Property

End Class
End Namespace
