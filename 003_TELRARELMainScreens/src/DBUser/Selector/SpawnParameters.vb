Namespace DBUser.Selector

  ''' <summary>
  ''' Values the calling screen passes in. Setting any of them raises HasSpawnCallValue, which
  ''' tells the screen it was opened for a given record.
  ''' </summary>
  Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Only the setters below raise this flag, and nothing in this class sets it back to False.
    ''' Once any property has been given a value, setting it to Nothing later leaves the flag True.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' No property in this class sets this flag, so it keeps its False default. The List screen's
    ''' UserRoleID, by contrast, raises both flags.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#Region "Properties from calling screen"

    Private _Main_ProjectID As Integer?
    Public Property Main_ProjectID As Integer?
      Get
        Return _Main_ProjectID
      End Get
      Set(value As Integer?)
        _Main_ProjectID = value
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property

    Private _Main_TeamRoleID As Integer?
    Public Property Main_TeamRoleID As Integer?
      Get
        Return _Main_TeamRoleID
      End Get
      Set(value As Integer?)
        _Main_TeamRoleID = value
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property

    Private _Main_IsActive As Boolean?
    Public Property Main_IsActive As Boolean?
      Get
        Return _Main_IsActive
      End Get
      Set(value As Boolean?)
        _Main_IsActive = value
        ' The IsNot Nothing test on a Boolean? matches HasValue. A passed False therefore counts
        ' as a value and raises the flag just as True does.
        If value IsNot Nothing Then HasSpawnCallValue = True
      End Set
    End Property

    Private _DBUserID As Integer?
    Public Property DBUserID As Integer?
      Get
        Return _DBUserID
      End Get
      Set(value As Integer?)
        _DBUserID = value
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property

#End Region

  End Class

End Namespace
