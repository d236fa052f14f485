Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Spawners
Imports TELRAREL.Common.BLL

Namespace TaxReturn_IPPIN.Editor
  ''' <summary>
  ''' Carries the values handed to the IP PIN editor when it is spawned, together with the interface
  ''' flags that report whether such values were supplied.
  ''' </summary>
  Public Class SpawnParameters : Implements ISpawnParameters
    Private _HasSpawnCallValue As Boolean = False
    Private _HasVisibleFilterSpawnCallValue As Boolean = False
    Private _TaxReturnID As Integer? = Nothing

    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
      Get
        Return Me._HasSpawnCallValue
      End Get
      Set(value As Boolean)
        Me._HasSpawnCallValue = value
      End Set
    End Property
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
      Get
        Return Me._HasVisibleFilterSpawnCallValue
      End Get
      Set(value As Boolean)
        Me._HasVisibleFilterSpawnCallValue = value
      End Set
    End Property
    ''' <summary>
    ''' Assigning a value sets HasSpawnCallValue to True. Assigning Nothing leaves the flag as it
    ''' was, so it never resets it to False.
    ''' </summary>
    Public Property TaxReturnID As Integer?
      Get
        Return Me._TaxReturnID
      End Get
      Set(value As Integer?)
        Me._TaxReturnID = value
        If value.HasValue Then
          Me.HasSpawnCallValue = True
        End If
      End Set
    End Property
  End Class
End Namespace
