' Carries the TaxReturnID given when the editor is opened. RefreshControls copies it into
' Fields.TaxReturnID on first load.
Imports CS = RalnoRo

Namespace TaxReturn_NonUSPrivatePension.Editor

  Public Class SpawnParameters
    Implements CS.WinForms.Interfaces.ISpawnParameters

#Region "Constructors"

    Public Sub New()
      Me.HasSpawnCallValue = False
      Me.HasVisibleFilterSpawnCallValue = False
    End Sub

#End Region

#Region "Properties"

    Public Property HasSpawnCallValue As Boolean Implements CS.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements CS.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxReturnID As Integer? = Nothing
    Public Property TaxReturnID As Integer?
      Get
        Return _TaxReturnID
      End Get
      Set(value As Integer?)
        _TaxReturnID = value
        ' Assigning Nothing leaves HasSpawnCallValue as it was, so once it is True it stays True.
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property

#End Region

  End Class

End Namespace
