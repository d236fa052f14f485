' Carries optional starting values for spawning the team member performance details through
' ISpawnParameters, and records whether any were given. Each setter stores its value and, when it
' is non-null, raises HasSpawnCallValue; the date, team role and team member setters also raise
' HasVisibleFilterSpawnCallValue. The setters only ever raise the two flags, so assigning Nothing
' afterwards clears the value but not the flags, which only a direct assignment can lower.
Option Explicit On

Imports TELRAREL.Common
Imports RalnoRo.WinForms.Interfaces

Namespace TeamMemberPerformance.Details
    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Raised by any setter below that receives a value, and by the report tab setter only for
        ''' True.
        ''' </summary>
        Private _HasSpawnCallValue As Boolean = False
        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
            Get
                Return _HasSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasSpawnCallValue = value
            End Set
        End Property

        ''' <summary>
        ''' Not raised by IsProjectQuality_ReportTab, so a spawn that only picks the report tab has
        ''' HasSpawnCallValue True while this stays False.
        ''' </summary>
        Private _HasVisibleFilterSpawnCallValue As Boolean = False
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
                Return _HasVisibleFilterSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasVisibleFilterSpawnCallValue = value
            End Set
        End Property

        Private _DateFrom As Date? = Nothing
        Public Property DateFrom As Date?
            Get
                Return _DateFrom
            End Get
            Set(value As Date?)
                _DateFrom = value

                ' Assigning Nothing stores it but leaves both flags as they were, e.g. DateFrom
                ' set to a date then to Nothing gives Nothing with both flags still True.
                If value IsNot Nothing AndAlso value.HasValue Then
                    HasSpawnCallValue = True
                End If

                If value IsNot Nothing AndAlso value.HasValue Then
                    HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

        Private _DateTo As Date? = Nothing
        Public Property DateTo As Date?
            Get
                Return _DateTo
            End Get
            Set(value As Date?)
                _DateTo = value

                If value IsNot Nothing AndAlso value.HasValue Then
                    HasSpawnCallValue = True
                End If

                If value IsNot Nothing AndAlso value.HasValue Then
                    HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Starts as False rather than Nothing, so an untouched instance reads False here.
        ''' </summary>
        Private _IsProjectQuality_ReportTab As Boolean? = False
        Public Property IsProjectQuality_ReportTab As Boolean?
            Get
                Return _IsProjectQuality_ReportTab
            End Get
            Set(value As Boolean?)
                _IsProjectQuality_ReportTab = value

                ' Only True counts as a spawn value; assigning False or Nothing stores it without
                ' changing HasSpawnCallValue.
                If value IsNot Nothing AndAlso value.HasValue AndAlso value = True Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _ProjectQuality_Report_TeamRoleID As Integer? = Nothing
        Public Property ProjectQuality_Report_TeamRoleID As Integer?
            Get
                Return _ProjectQuality_Report_TeamRoleID
            End Get
            Set(value As Integer?)
                _ProjectQuality_Report_TeamRoleID = value

                ' Same flag rule as the dates: TeamRoleID = 3 raises both flags, and a later
                ' Nothing leaves them raised.
                If value IsNot Nothing AndAlso value.HasValue Then
                    HasSpawnCallValue = True
                End If

                If value IsNot Nothing AndAlso value.HasValue Then
                    HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property


        Private _TeamMemberUID As Integer? = Nothing
        Public Property TeamMemberUID As Integer?
            Get
                Return _TeamMemberUID
            End Get
            Set(value As Integer?)
                _TeamMemberUID = value

                ' Any non-null member id raises both flags, including 0 or a negative value, since
                ' only presence is tested.
                If value IsNot Nothing AndAlso value.HasValue Then
                    HasSpawnCallValue = True
                End If

                If value IsNot Nothing AndAlso value.HasValue Then
                    HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

    End Class
End Namespace
