' Produces a per-project table of days-in-house performance, filtered by date range, complexity,
' service line, office, workflow type and a parent-project flag. The constructor stores the
' filters and loads the matching rows at once, throwing if the load failed, so constructing the
' object is the data fetch. GenerateReport builds an A4 portrait report over those rows and calls
' Project_DIHKPIPerformanceListGrid, which defines eleven columns and adds the grid to _report.
' Every field except _report is fixed after construction, so one instance always renders the same
' data.
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers

Namespace Reports.Project_DIHKPIPerformance.Excel

    Public Class Report
        Implements IReport
        Private _report As RalnoRoReport
        Private ReadOnly _dateFrom As Date?
        Private ReadOnly _dateTo As Date?
        Private ReadOnly _projectComplexityID As Integer?
        Private ReadOnly _officeID_ServiceLineID As Integer?
        Private ReadOnly _officeID As Integer?
        Private ReadOnly _workflowTypeID As Integer?
        Private ReadOnly _hasNoParentProject As Boolean
        Private ReadOnly _project_DIHKPIPerformanceListCacheItem As CacheItem
        Public ReadOnly Property DocumentFileName() As String Implements IReport.DocumentFileName
            Get
                Return "DIH Performance Breakdown Report"
            End Get
        End Property

        Public Sub New(ByVal DateFrom As Date?, ByVal DateTo As Date?, ByVal ProjectComplexityID As Integer?, ByVal OfficeID_ServiceLineID As Integer?, ByVal OfficeID As Integer?, ByVal WorkflowTypeID As Integer?, ByVal HasNoParentProject As Boolean)
            _dateFrom = DateFrom
            _dateTo = DateTo
            _projectComplexityID = ProjectComplexityID
            _officeID_ServiceLineID = OfficeID_ServiceLineID
            _officeID = OfficeID
            _workflowTypeID = WorkflowTypeID
            _hasNoParentProject = HasNoParentProject

            'Get the report data list
            _project_DIHKPIPerformanceListCacheItem = DataLayer.Project_DIHKPIPerformanceList.Get(_dateFrom, _dateTo, _officeID, _workflowTypeID, _projectComplexityID, _hasNoParentProject, officeID_ServiceLineID:=_officeID_ServiceLineID)
            ' The Get call takes office and workflow type before complexity, unlike this
            ' constructor's order, and passes all but the service line by position. Reordering
            ' those arguments would filter on the wrong values without any error. A failed load
            ' throws here with the cache item.
            If Not _project_DIHKPIPerformanceListCacheItem.Success Then Throw New CacheItemException(_project_DIHKPIPerformanceListCacheItem)
        End Sub

        ''' <summary>
        ''' This method creates _report and must run before the grid method; each call starts a
        ''' fresh report over the stored data.
        ''' </summary>
        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            'Initialise report
            _report = New RalnoRoReport(PageTypes.A4_Portrait, _project_DIHKPIPerformanceListCacheItem.Data)

            'Add report grid
            Project_DIHKPIPerformanceListGrid()

            Return _report
        End Function

        ''' <summary>
        ''' Reads _report.PageType, so it depends on GenerateReport having set _report first.
        ''' </summary>
        Private Sub Project_DIHKPIPerformanceListGrid()
            Dim section As New GridSection(_report.PageType, _project_DIHKPIPerformanceListCacheItem.Data, (AbstractBorderType.All), summaryLabel:="Total")

            section.AddColumn(Project_DIHKPIPerformanceList.Fields.PROJECTFULLNAME, ColumnType._String, justification:=AlignmentH.Left, fieldHeading:="Project", fieldWidth:=200)
            section.AddColumn(Project_DIHKPIPerformanceList.Fields.PROJECTCOMPLEXITYNAME, ColumnType._String, justification:=AlignmentH.Left, fieldHeading:="Complexity", fieldWidth:=120)
            section.AddColumn(Project_DIHKPIPerformanceList.Fields.OFFICEID_SERVICELINENAME, ColumnType._String, justification:=AlignmentH.Left, fieldHeading:="Line of" & vbCrLf & "Service", fieldWidth:=120)
            section.AddColumn(Project_DIHKPIPerformanceList.Fields.OFFICENAME, ColumnType._String, justification:=AlignmentH.Left, fieldHeading:="Office", fieldWidth:=120)
            section.AddColumn(Project_DIHKPIPerformanceList.Fields.WORKFLOWTYPENAME, ColumnType._String, justification:=AlignmentH.Left, fieldHeading:="Workflow" & vbCrLf & "Type", fieldWidth:=120)
            ' This is one of only two columns with summaryType Sum, the other being INHOUSEDAYS;
            ' no other column requests a summary beside the "Total" label.
            section.AddColumn(Project_DIHKPIPerformanceList.Fields.TAXYEARCOUNT, ColumnType._Integer, justification:=AlignmentH.Right, summaryType:=ColumnSummaryType.Sum, fieldHeading:="No of" & vbCrLf & "Tax Years", fieldWidth:=60, fieldFormat:="{0:n0}")
            ' The pattern gives a two-digit day, an abbreviated month name and a four-digit year.
            section.AddColumn(Project_DIHKPIPerformanceList.Fields.COMPLETEDDATE, ColumnType._String, justification:=AlignmentH.Center, fieldHeading:="Completed" & vbCrLf & "Date", fieldWidth:=90, fieldFormat:="{0:dd MMM yyyy}")
            section.AddColumn(Project_DIHKPIPerformanceList.Fields.HASPARENTPROJECT, ColumnType._YesNo, justification:=AlignmentH.Center, fieldHeading:="Child" & vbCrLf & "Project?", fieldWidth:=60)
            ' "{0:###,0.###}" groups thousands and keeps up to three decimals without trailing
            ' zeros, e.g. 1234.5 shows as "1,234.5" and 12 as "12" when commas group digits.
            section.AddColumn(Project_DIHKPIPerformanceList.Fields.INHOUSEDAYS, ColumnType._Integer, justification:=AlignmentH.Right, summaryType:=ColumnSummaryType.Sum, fieldHeading:="Days In House", fieldWidth:=60, fieldFormat:="{0:###,0.###}")
            ' No summary type is set, so target days are not totalled, unlike the actual days
            ' above.
            section.AddColumn(Project_DIHKPIPerformanceList.Fields.INHOUSEKPIDAYS, ColumnType._Integer, justification:=AlignmentH.Right, fieldHeading:="Days In House" & vbCrLf & "KPI Target", fieldWidth:=60, fieldFormat:="{0:n0}")
            ' The eleven column widths add up to 1190.
            section.AddColumn(Project_DIHKPIPerformanceList.Fields.INHOUSEKPIREPORTSTATUSNAME, ColumnType._String, justification:=AlignmentH.Left, fieldHeading:="Days In House" & vbCrLf & "Performance", fieldWidth:=180)

            _report.AddSection(section, SpacerType.LineSpacer)
        End Sub

    End Class

End Namespace
