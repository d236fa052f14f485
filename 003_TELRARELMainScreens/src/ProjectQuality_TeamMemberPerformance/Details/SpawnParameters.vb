' Carries the optional values a caller passes when opening the team member performance details,
' and records in two flags whether anything was passed. Each setter stores its value and raises
' the flags, so a caller assigns only the properties it cares about. The consumer then reads
' HasSpawnCallValue and HasVisibleFilterSpawnCallValue to decide what to apply. The flags are only
' ever raised here, never lowered.
Namespace ProjectQuality_TeamMemberPerformance.Details
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Set True by any setter given a value, including the two tab selectors. Assigning Nothing
    ''' later leaves it True, so a reused instance keeps reporting a value.
    ''' </summary>
    Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' Raised only by the date and ID setters, not by the tab selectors, so choosing a tab alone
    ''' leaves this False.
    ''' </summary>
    Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Public Property DateFrom As Date?
        Set(value As Date?)
            _DateFrom = value
            ' Nothing leaves both flags as they were. For example, setting DateFrom to a date and
            ' then back to Nothing still leaves both flags True.
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
        Get
            Return _DateFrom
        End Get
    End Property
    Private _DateFrom As Date?

    Public Property DateTo As Date?
        Set(value As Date?)
            _DateTo = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
        Get
            Return _DateTo
        End Get
    End Property
    Private _DateTo As Date?

    ''' <summary>
    ''' Provides whether or not to show IsProjectQuality_ByTeamMemberRole Tab (default is False)
    ''' </summary>
    ''' <remarks>
    ''' Set to avoid the need to apply filters for the grid
    ''' </remarks>
    Public Property IsProjectQuality_ByTeamMemberRoleTab As Boolean?
        Set(value As Boolean?)
            _IsProjectQuality_ByTeamMemberRoleTab = value
            ' Comparing a Boolean? with True yields Nothing when value is Nothing, and If treats
            ' that as False. So only an explicit True raises the flag; False and Nothing are
            ' stored without touching it.
            If value = True Then HasSpawnCallValue = True
        End Set
        Get
            Return _IsProjectQuality_ByTeamMemberRoleTab
        End Get
    End Property
    ''' <summary>
    ''' Starts as False rather than Nothing, so the getter returns False until a caller assigns
    ''' something.
    ''' </summary>
    Private _IsProjectQuality_ByTeamMemberRoleTab As Boolean? = False

    ''' <summary>
    ''' Provides whether or not to show IsProjectQuality_Report Tab (default is False)
    ''' </summary>
    ''' <remarks>
    ''' Set to avoid the need to apply filters for the grid
    ''' </remarks>
    Public Property IsProjectQuality_ReportTab As Boolean?
        Set(value As Boolean?)
            _IsProjectQuality_ReportTab = value
            ' Same rule as the role tab: only True raises HasSpawnCallValue, and
            ' HasVisibleFilterSpawnCallValue stays untouched.
            If value = True Then HasSpawnCallValue = True
        End Set
        Get
            Return _IsProjectQuality_ReportTab
        End Get
    End Property
    Private _IsProjectQuality_ReportTab As Boolean? = False

    Public Property JobTitleGroupID As Integer?
        Set(value As Integer?)
            _JobTitleGroupID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
        Get
            Return _JobTitleGroupID
        End Get
    End Property
    Private _JobTitleGroupID As Integer?

    Public Property LocationID As Integer?
        Set(value As Integer?)
            _LocationID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
        Get
            Return _LocationID
        End Get
    End Property
    Private _LocationID As Integer?

    Public Property ParentUserGroupID As Integer?
        Set(value As Integer?)
            _ParentUserGroupID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
        Get
            Return _ParentUserGroupID
        End Get
    End Property
    Private _ParentUserGroupID As Integer?

    Public Property ProjectQuality_Report_TeamRoleID As Integer?
        Set(value As Integer?)
            _ProjectQuality_Report_TeamRoleID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
        Get
            Return _ProjectQuality_Report_TeamRoleID
        End Get
    End Property
    Private _ProjectQuality_Report_TeamRoleID As Integer?

    Public Property TeamMemberUID As Integer?
        Set(value As Integer?)
            _TeamMemberUID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
        Get
            Return _TeamMemberUID
        End Get
    End Property
    Private _TeamMemberUID As Integer?

End Class
End Namespace
