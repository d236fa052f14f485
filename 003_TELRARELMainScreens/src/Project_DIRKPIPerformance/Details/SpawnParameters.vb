Imports RalnoRo.WinForms.Interfaces

Namespace Project_DIRKPIPerformance.Details

    ''' <summary>
    ''' The container for the spawn parameters.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Property marking the object as having a spawn call value.
        ''' </summary>
        ''' <returns>True if any of the bound values has a value, false if none of the bound values have value yet.</returns>
        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

        ''' <summary>
        ''' Property marking the object as having a spawn call filter value.
        ''' </summary>
        ''' <returns>True if any of the bound values has a filter value, false if none of the bound values have filter value yet.</returns>
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        ''' <summary>
        ''' New Date? starts with no value, so an unset DateFrom never marks a spawn call.
        ''' </summary>
        Private _DateFrom As New Date?
        ''' <summary>
        ''' DateFrom
        ''' </summary>
        Public Property DateFrom() As Date?
            Set

                _DateFrom = Value

                'mark the object as a spawn call
                If (Value.HasValue = True) Then
                    ' Both flags only ever turn on. Setting this property back to Nothing leaves
                    ' them True, so a value once passed still counts as a spawn call.
                    Me.HasSpawnCallValue = True
                    'mark the object as a visible filter spawn call
                    Me.HasVisibleFilterSpawnCallValue = True
                End If

            End Set
            Get
                Return _DateFrom
            End Get
        End Property

        Private _DateTo As New Date?
        ''' <summary>
        ''' DateTo
        ''' </summary>
        Public Property DateTo() As Date?
            Set

                _DateTo = Value

                'mark the object as a spawn call
                If (Value.HasValue = True) Then
                    Me.HasSpawnCallValue = True
                    'mark the object as a visible filter spawn call
                    Me.HasVisibleFilterSpawnCallValue = True
                End If

            End Set
            Get
                Return _DateTo
            End Get
        End Property

        ''' <summary>
        ''' This starts as False rather than Nothing. Only an explicit True marks a spawn call, so
        ''' passing False or Nothing leaves both flags as they were.
        ''' </summary>
        Private _HasNoParentProject As New Boolean?(False)
        ''' <summary>
        ''' HasNoParentProject
        ''' </summary>
        Public Property HasNoParentProject() As Boolean?
            Set

                _HasNoParentProject = Value

                'mark the object as a spawn call
                If (Value.HasValue = True AndAlso Value = True) Then
                    Me.HasSpawnCallValue = True
                    'mark the object as a visible filter spawn call
                    Me.HasVisibleFilterSpawnCallValue = True
                End If

            End Set
            Get
                Return _HasNoParentProject
            End Get
        End Property

        ''' <summary>
        ''' This also defaults to False, so only an explicit True has any effect on the flags.
        ''' </summary>
        Private _IsProject_DIRKPIPerformanceTab As New Boolean?(False)
        ''' <summary>
        ''' Flag that indicates whether the spawn call targets the Project_DIRKPIPerformance tab.
        ''' </summary>
        Public Property IsProject_DIRKPIPerformanceTab() As Boolean?
            Set
                _IsProject_DIRKPIPerformanceTab = Value
                'mark the object as a spawn call
                If (Value.HasValue = True AndAlso Value = True) Then
                    ' Only HasSpawnCallValue is set. Targeting the tab is not a visible filter, so
                    ' HasVisibleFilterSpawnCallValue stays as the other properties left it.
                    Me.HasSpawnCallValue = True
                End If
            End Set
            Get
                Return _IsProject_DIRKPIPerformanceTab
            End Get
        End Property

        ''' <summary>
        ''' Only HasValue is tested. Any ID, including 0 or a negative number, marks both flags.
        ''' </summary>
        Private _OfficeID As New Integer?
        ''' <summary>
        ''' OfficeID
        ''' </summary>
        Public Property OfficeID() As Integer?
            Set

                _OfficeID = Value

                'mark the object as a spawn call
                If (Value.HasValue = True) Then
                    Me.HasSpawnCallValue = True
                    'mark the object as a visible filter spawn call
                    Me.HasVisibleFilterSpawnCallValue = True
                End If

            End Set
            Get
                Return _OfficeID
            End Get
        End Property

        Private _Project_DIRKPIPerformance_RoleKPIReportStatusID As New Integer?
        ''' <summary>
        ''' Role KPI Report Status
        ''' </summary>
        ''' <returns>The record id.</returns>
        Public Property Project_DIRKPIPerformance_RoleKPIReportStatusID() As Integer?
            Set
                ' As with the other IDs, any status value, even 0, counts as a visible filter
                ' spawn call.
                _Project_DIRKPIPerformance_RoleKPIReportStatusID = Value

                'mark the object as a spawn call
                If (Value.HasValue = True) Then
                    Me.HasSpawnCallValue = True
                    'mark the object as a visible filter spawn call
                    Me.HasVisibleFilterSpawnCallValue = True
                End If

            End Set
            Get
                Return _Project_DIRKPIPerformance_RoleKPIReportStatusID
            End Get
        End Property

        Private _TeamRoleID As New Integer?
        ''' <summary>
        ''' TeamRoleID
        ''' </summary>
        Public Property TeamRoleID() As Integer?
            Set

                _TeamRoleID = Value

                'mark the object as a spawn call
                If (Value.HasValue = True) Then
                    Me.HasSpawnCallValue = True
                    'mark the object as a visible filter spawn call
                    Me.HasVisibleFilterSpawnCallValue = True
                End If

            End Set
            Get
                Return _TeamRoleID
            End Get
        End Property

        Private _WorkflowTypeID As New Integer?
        ''' <summary>
        ''' WorkflowTypeID
        ''' </summary>
        Public Property WorkflowTypeID() As Integer?
            Set

                _WorkflowTypeID = Value

                'mark the object as a spawn call
                If (Value.HasValue = True) Then
                    Me.HasSpawnCallValue = True
                    'mark the object as a visible filter spawn call
                    Me.HasVisibleFilterSpawnCallValue = True
                End If

            End Set
            Get
                Return _WorkflowTypeID
            End Get
        End Property

    End Class


End Namespace
