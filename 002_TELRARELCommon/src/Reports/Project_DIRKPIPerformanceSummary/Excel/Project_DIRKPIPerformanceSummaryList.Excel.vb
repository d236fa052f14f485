' Builds a spreadsheet report of KPI performance per team role. The constructor fetches the
' filtered rows once, and GenerateReport places them in an A4 portrait report with a single
' four-column grid. Project counts are summed into a Total row, and percentages are formatted as
' fractions.
Imports RalnoRo.Reporting.Constants
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.Reporting.Rendering
Imports TELRAREL.Common.Helpers.RENNONOR
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.Structures

Namespace Reports.Project_DIRKPIPerformanceSummary.Excel

    Public Class Report
        Implements IReport

        Private _report As RalnoRoReport
        Private ReadOnly _dateFrom As Date?
        Private ReadOnly _dateTo As Date?
        Private ReadOnly _teamRoleID As Integer?
        Private ReadOnly _officeID As Integer?
        Private ReadOnly _workflowTypeID As Integer?
        Private ReadOnly _hasNoParentProject As Boolean

        Private ReadOnly _project_DIRKPIPerformanceSummaryListCacheItem As DAL.Framework.CacheItem

        Public Sub New(ByVal DateFrom As Date?,
                       ByVal DateTo As Date?,
                       ByVal TeamRoleID As Integer?,
                       ByVal OfficeID As Integer?,
                       ByVal WorkflowTypeID As Integer?,
                       ByVal HasNoParentProject As Boolean)

            _dateFrom = DateFrom
            _dateTo = DateTo
            _teamRoleID = TeamRoleID
            _officeID = OfficeID
            _workflowTypeID = WorkflowTypeID
            _hasNoParentProject = HasNoParentProject

            ' The arguments follow the Get method's positional order, which differs from the
            ' constructor's order. A failed load throws right after this, before any report
            ' exists.
            _project_DIRKPIPerformanceSummaryListCacheItem = DataLayer.Project_DIRKPIPerformanceSummaryList.Get(_dateFrom, _dateTo, _officeID, _workflowTypeID, _hasNoParentProject, _teamRoleID)
            If _project_DIRKPIPerformanceSummaryListCacheItem.Success = False Then Throw New CacheItemException(_project_DIRKPIPerformanceSummaryListCacheItem)

        End Sub

        Public Readonly Property DocumentFileName() As String Implements IReport.DocumentFileName
            Get
                Return "DIR Performance Report"
            End Get
        End Property

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            ' _report must be set before the grid builder runs, since that builder reads its
            ' PageType.
            _report = New RalnoRoReport(PageTypes.A4_Portrait, _project_DIRKPIPerformanceSummaryListCacheItem.Data)
            Project_DIRKPIPerformanceSummaryListGrid()
            Return _report
        End Function

        Private Sub Project_DIRKPIPerformanceSummaryListGrid()
            Dim section As GridSection
            ' The grid is bound to the same cached data as the report, with an outer border and a
            ' summary row labelled "Total".
            section = New GridSection(_report.PageType, _project_DIRKPIPerformanceSummaryListCacheItem.Data, AbstractBorderType.Outer, SummaryLabel:="Total")

            section.AddColumn(Project_DIRKPIPerformanceSummaryList.Fields.TEAMROLENAME, ColumnType.String, ColumnSummaryType.Group, AlignmentH.Left, "Team Role", Width:=140)
            ' No Width is given here, so this column takes the optional default.
            section.AddColumn(Project_DIRKPIPerformanceSummaryList.Fields.ROLEKPIREPORTSTATUSNAME, ColumnType.String, ColumnSummaryType.Group, AlignmentH.Left, "Days In Role" & vbCrLf & "Performance")
            ' Only this count column is marked SUM. With "{0:n0}", 1500 shows as 1,500.
            section.AddColumn(Project_DIRKPIPerformanceSummaryList.Fields.PROJECTCOUNT, ColumnType.Decimal, ColumnSummaryType.SUM, AlignmentH.Right, "No of" & vbCrLf & "Projects", Width:=60, FormatString:="{0:n0}")
            ' The percentage column uses Group, not SUM. "{0:p1}" turns a stored 0.4 into 40.0%.
            section.AddColumn(Project_DIRKPIPerformanceSummaryList.Fields.PROJECTPERCENT, ColumnType.Decimal, ColumnSummaryType.Group, AlignmentH.Right, "%", Width:=60, FormatString:="{0:p1}")

            ' This single grid is the whole report, and it is followed by a one-line spacer.
            _report.AddSection(section, SpacerType.Spacer_1_Line)
        End Sub

    End Class

End Namespace
