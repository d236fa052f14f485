Namespace DBUser.List

  ''' <summary>
  ''' Values the calling screen passes in. Setting any of them raises HasSpawnCallValue, which
  ''' tells the screen it was opened for a given record.
  ''' </summary>
  Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _userRoleID As Integer?

    ''' <summary>
    ''' The role whose users are listed (User Rights Roles' View Users); a value raises both flags.
    ''' </summary>
    Public Property UserRoleID As Integer?
      Get
        Return _userRoleID
      End Get
      Set(value As Integer?)
        _userRoleID = value
        If value.HasValue Then
          HasSpawnCallValue = True
          HasVisibleFilterSpawnCallValue = True
        End If
      End Set
    End Property

  End Class

End Namespace
