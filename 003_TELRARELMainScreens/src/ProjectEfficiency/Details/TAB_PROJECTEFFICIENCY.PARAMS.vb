' Carries optional values for the project efficiency details, and uses two flags to record whether
' any value was supplied. Each setter stores its value and raises HasSpawnCallValue when the value
' counts as given. The date and ID filters, and IsNotComplete when True, also raise
' HasVisibleFilterSpawnCallValue; the three tab properties do not. Setters only ever set the flags
' to True, so a reader sees whether any qualifying value was ever assigned on this instance.
Imports RalnoRo.WinForms.Interfaces

Namespace ProjectEfficiency.Details

  Public Class SpawnParameters : Implements ISpawnParameters

    ''' <summary>
    ''' Becomes True once any property below is given a qualifying value. No setter resets it, so
    ''' assigning Nothing later leaves it True.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' Set only by the filter properties, never by the three tab properties below.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _DateFrom As DateTime? = Nothing
    Public Property DateFrom As DateTime?
      Get
        Return _DateFrom
      End Get
      Set(value As DateTime?)
        _DateFrom = value
        ' Example: setting DateFrom to a date raises both flags. A later DateFrom = Nothing stores
        ' Nothing, but both flags stay True.
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Private _DateTo As DateTime? = Nothing
    Public Property DateTo As DateTime?
      Get
        Return _DateTo
      End Get
      Set(value As DateTime?)
        _DateTo = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    ''' <summary>
    ''' Unlike the date and ID fields, this starts as False rather than Nothing. Only an explicit
    ''' True raises the flags, so False or Nothing counts as no value.
    ''' </summary>
    Private _IsNotComplete As Boolean? = False
    Public Property IsNotComplete As Boolean?
      Get
        Return _IsNotComplete
      End Get
      Set(value As Boolean?)
        _IsNotComplete = value
        If value.HasValue AndAlso value = True Then HasSpawnCallValue = True
        If value.HasValue AndAlso value = True Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    ''' <summary>
    ''' Setting True raises only HasSpawnCallValue, so a caller can tell this apart from a visible
    ''' filter value.
    ''' </summary>
    Private _IsProjectEfficiency_ByClientTab As Boolean? = False
    Public Property IsProjectEfficiency_ByClientTab As Boolean?
      Get
        Return _IsProjectEfficiency_ByClientTab
      End Get
      Set(value As Boolean?)
        _IsProjectEfficiency_ByClientTab = value
        If value.HasValue AndAlso value = True Then HasSpawnCallValue = True
      End Set
    End Property

    Private _IsProjectEfficiency_ByProjectTab As Boolean? = False
    Public Property IsProjectEfficiency_ByProjectTab As Boolean?
      Get
        Return _IsProjectEfficiency_ByProjectTab
      End Get
      Set(value As Boolean?)
        _IsProjectEfficiency_ByProjectTab = value
        If value.HasValue AndAlso value = True Then HasSpawnCallValue = True
      End Set
    End Property

    ''' <summary>
    ''' Same rule as the other two tab properties: True raises HasSpawnCallValue alone.
    ''' </summary>
    Private _IsProjectEfficiencyTab As Boolean? = False
    Public Property IsProjectEfficiencyTab As Boolean?
      Get
        Return _IsProjectEfficiencyTab
      End Get
      Set(value As Boolean?)
        _IsProjectEfficiencyTab = value
        If value.HasValue AndAlso value = True Then HasSpawnCallValue = True
      End Set
    End Property

    ''' <summary>
    ''' Any value, including 0 or a negative number, counts as given, because the setter checks
    ''' HasValue only.
    ''' </summary>
    Private _LocationID As Integer? = Nothing
    Public Property LocationID As Integer?
      Get
        Return _LocationID
      End Get
      Set(value As Integer?)
        _LocationID = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Private _OfficeID As Integer? = Nothing
    Public Property OfficeID As Integer?
      Get
        Return _OfficeID
      End Get
      Set(value As Integer?)
        _OfficeID = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Private _OfficeID_ServiceLineID As Integer? = Nothing
    Public Property OfficeID_ServiceLineID As Integer?
      Get
        Return _OfficeID_ServiceLineID
      End Get
      Set(value As Integer?)
        _OfficeID_ServiceLineID = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    ''' <summary>
    ''' Kept separate from ProjectEfficiency_ClientID. Both raise the same two flags, and neither
    ''' setter reads or changes the other.
    ''' </summary>
    Private _ProjectEfficiency_ByProject_ClientID As Integer? = Nothing
    Public Property ProjectEfficiency_ByProject_ClientID As Integer?
      Get
        Return _ProjectEfficiency_ByProject_ClientID
      End Get
      Set(value As Integer?)
        _ProjectEfficiency_ByProject_ClientID = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Private _ProjectEfficiency_ClientID As Integer? = Nothing
    Public Property ProjectEfficiency_ClientID As Integer?
      Get
        Return _ProjectEfficiency_ClientID
      End Get
      Set(value As Integer?)
        _ProjectEfficiency_ClientID = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Private _ProjectEfficiency_ProjectID As Integer? = Nothing
    Public Property ProjectEfficiency_ProjectID As Integer?
      Get
        Return _ProjectEfficiency_ProjectID
      End Get
      Set(value As Integer?)
        _ProjectEfficiency_ProjectID = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Private _ProjectEfficiency_TeamRoleID As Integer? = Nothing
    Public Property ProjectEfficiency_TeamRoleID As Integer?
      Get
        Return _ProjectEfficiency_TeamRoleID
      End Get
      Set(value As Integer?)
        _ProjectEfficiency_TeamRoleID = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    ''' <summary>
    ''' As with every Integer? property here, this setter raises the flags on any value and never
    ''' lowers them.
    ''' </summary>
    Private _TeamMemberUID As Integer? = Nothing
    Public Property TeamMemberUID As Integer?
      Get
        Return _TeamMemberUID
      End Get
      Set(value As Integer?)
        _TeamMemberUID = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

  End Class
End Namespace
