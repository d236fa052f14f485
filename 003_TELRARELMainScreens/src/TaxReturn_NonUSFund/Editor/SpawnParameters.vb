Namespace TaxReturn_NonUSFund.Editor
  Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxReturnID As Integer?

    Public Property TaxReturnID As Integer?
      Get
        Return _TaxReturnID
      End Get
      Set(value As Integer?)
        _TaxReturnID = value
        ' A non-Nothing ID sets HasSpawnCallValue to True, but assigning Nothing afterwards leaves
        ' the flag unchanged rather than clearing it.
        If value IsNot Nothing Then HasSpawnCallValue = True
      End Set
    End Property

    Public Sub New()
      ' Both flags start False, so HasSpawnCallValue becomes True only once TaxReturnID receives a
      ' value or the flag is set directly.
      HasSpawnCallValue = False
      HasVisibleFilterSpawnCallValue = False
    End Sub

  End Class
End Namespace
