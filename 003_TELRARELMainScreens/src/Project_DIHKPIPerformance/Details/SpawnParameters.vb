' Carries optional filter and tab values through the ISpawnParameters interface and records in two
' flags whether any of them was supplied. Each setter stores its value in a private field. When
' the value counts as supplied, it sets HasSpawnCallValue and, for the filter values, also
' HasVisibleFilterSpawnCallValue. Only the setters turn the flags on, and no setter here turns
' them off, so clearing a value later leaves them True. The field initializers bypass the setters,
' so a new instance starts with both flags False.
Namespace Project_DIHKPIPerformance.Details
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Set to True by every setter given a supplied value, including the two tab selectors;
        ''' nothing in this class sets it back to False.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' Set only by the date, ID and HasNoParentProject setters. Selecting a tab alone leaves it
        ''' False: IsProject_DIHKPIPerformanceTab = True sets HasSpawnCallValue but not this flag.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        ''' <summary>
        ''' Initial values are assigned directly to the fields rather than through the properties,
        ''' so they never raise either flag.
        ''' </summary>
        Private _DateFrom As Date? = Nothing
        Private _DateTo As Date? = Nothing
        ''' <summary>
        ''' The Boolean? fields start at False rather than Nothing; for the flags, False and Nothing
        ''' both mean not supplied.
        ''' </summary>
        Private _HasNoParentProject As Boolean? = False
        Private _IsProject_DIHKPIPerformanceByComplexitySummaryTab As Boolean? = False
        Private _IsProject_DIHKPIPerformanceTab As Boolean? = False
        Private _OfficeID As Integer? = Nothing
        Private _OfficeID_ServiceLineID As Integer? = Nothing
        Private _Project_DIHKPIPerformance_InHouseKPIReportStatusID As Integer? = Nothing
        Private _Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusID As Integer? = Nothing
        Private _ProjectComplexityID As Integer? = Nothing
        Private _WorkflowTypeID As Integer? = Nothing

        Public Property DateFrom As Date?
            Get
                Return _DateFrom
            End Get
            Set(value As Date?)
                _DateFrom = value
                ' Any non-Nothing date counts as supplied, whatever its value.
                If value IsNot Nothing Then HasSpawnCallValue = True
                If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property
        Public Property DateTo As Date?
            Get
                Return _DateTo
            End Get
            Set(value As Date?)
                _DateTo = value
                If value IsNot Nothing Then HasSpawnCallValue = True
                If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property
        Public Property HasNoParentProject As Boolean?
            Get
                Return _HasNoParentProject
            End Get
            Set(value As Boolean?)
                _HasNoParentProject = value
                ' Comparison binds tighter than OrElse, so the condition is value OrElse False.
                ' With value Nothing the result is Nothing, which If treats as False, so only True
                ' raises the flags; False and Nothing leave them as they were.
                If value OrElse False = True Then HasSpawnCallValue = True
                If value OrElse False = True Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property
        Public Property IsProject_DIHKPIPerformanceByComplexitySummaryTab As Boolean?
            Get
                Return _IsProject_DIHKPIPerformanceByComplexitySummaryTab
            End Get
            Set(value As Boolean?)
                _IsProject_DIHKPIPerformanceByComplexitySummaryTab = value
                ' Unlike the filter setters, a True tab selection raises only HasSpawnCallValue,
                ' not HasVisibleFilterSpawnCallValue.
                If value OrElse False = True Then HasSpawnCallValue = True
            End Set
        End Property
        Public Property IsProject_DIHKPIPerformanceTab As Boolean?
            Get
                Return _IsProject_DIHKPIPerformanceTab
            End Get
            Set(value As Boolean?)
                _IsProject_DIHKPIPerformanceTab = value
                If value OrElse False = True Then HasSpawnCallValue = True
            End Set
        End Property
        Public Property OfficeID As Integer?
            Get
                Return _OfficeID
            End Get
            Set(value As Integer?)
                _OfficeID = value
                ' Setting OfficeID to 5 and then to Nothing leaves _OfficeID as Nothing while both
                ' flags stay True. An ID of 0 is not Nothing, so it still counts as supplied.
                If value IsNot Nothing Then HasSpawnCallValue = True
                If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property
        Public Property OfficeID_ServiceLineID As Integer?
            Get
                Return _OfficeID_ServiceLineID
            End Get
            Set(value As Integer?)
                _OfficeID_ServiceLineID = value
                If value IsNot Nothing Then HasSpawnCallValue = True
                If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property
        Public Property Project_DIHKPIPerformance_InHouseKPIReportStatusID As Integer?
            Get
                Return _Project_DIHKPIPerformance_InHouseKPIReportStatusID
            End Get
            Set(value As Integer?)
                _Project_DIHKPIPerformance_InHouseKPIReportStatusID = value
                If value IsNot Nothing Then HasSpawnCallValue = True
                If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property
        Public Property Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusID As Integer?
            Get
                Return _Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusID
            End Get
            Set(value As Integer?)
                _Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusID = value
                If value IsNot Nothing Then HasSpawnCallValue = True
                If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property
        Public Property ProjectComplexityID As Integer?
            Get
                Return _ProjectComplexityID
            End Get
            Set(value As Integer?)
                _ProjectComplexityID = value
                If value IsNot Nothing Then HasSpawnCallValue = True
                If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property
        Public Property WorkflowTypeID As Integer?
            Get
                Return _WorkflowTypeID
            End Get
            Set(value As Integer?)
                _WorkflowTypeID = value
                If value IsNot Nothing Then HasSpawnCallValue = True
                If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property
    End Class
End Namespace
