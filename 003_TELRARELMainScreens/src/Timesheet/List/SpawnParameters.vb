' Carries the optional date range, team member and year that can be handed to the timesheet list
' when it is opened, plus two flags saying whether any were supplied. Each setter stores its value
' and, when the value is not Nothing, raises both flags. Setting Nothing never lowers them, so
' once any value has been given the flags stay True.
Namespace Timesheet.List
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region "Properties"
    ''' <summary>
    ''' Both flags start False, so a fresh instance whose setters were never called reports no spawn
    ''' values.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _DateFrom As DateTime? = Nothing
    Private _DateTo As DateTime? = Nothing
    Private _TeamMemberUID As Integer? = Nothing
    Private _TimesheetYear As Integer? = Nothing

    Public Property DateFrom As DateTime?
        Get
            Return _DateFrom
        End Get
        Set(value As DateTime?)
            _DateFrom = value
            ' For example, setting DateFrom to a date and then back to Nothing leaves DateFrom
            ' empty but both flags True.
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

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

    Public Property TimesheetYear As Integer?
        Get
            Return _TimesheetYear
        End Get
        Set(value As Integer?)
            _TimesheetYear = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property
#End Region

End Class
End Namespace
