' Carries the values passed when this editor is opened; TaxReturnID is the only screen-specific
' one, and DataBinder copies it into the fields on its first refresh.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_USPartnership.Editor

  Public Class SpawnParameters
    Implements ISpawnParameters

    Public Sub New()

      ' initialise to default values
      HasSpawnCallValue = False
      HasVisibleFilterSpawnCallValue = False
      TaxReturnID = Nothing

    End Sub

    Public Property HasSpawnCallValue As Boolean _
                                           Implements ISpawnParameters.HasSpawnCallValue

    Private _HasVisibleFilterSpawnCallValue As Boolean 'the field
    ' The property for accessing the above field:
    Public Property HasVisibleFilterSpawnCallValue As Boolean _
                                           Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
      Get
        Return _HasVisibleFilterSpawnCallValue
      End Get
      Set(ByVal value As Boolean)
        _HasVisibleFilterSpawnCallValue = value
      End Set
    End Property

    Private _TaxReturnID As Integer?
    ''' <summary>
    ''' Assigning a non-null ID also sets HasSpawnCallValue to True; assigning Nothing leaves that
    ''' flag as it was.
    ''' </summary>
    Public Property TaxReturnID As Integer?
      Get
        Return _TaxReturnID
      End Get
      Set(value As Integer?)
        _TaxReturnID = value
        If value IsNot Nothing Then
          HasSpawnCallValue = True
        End If
      End Set
    End Property


  End Class

End Namespace
