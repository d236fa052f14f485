' Builds a landscape A4 grid report of project counts and project-tax-year counts, grouped by
' complexity and by days-in-house performance status. The constructor stores the filters and
' fetches the summary list through DataLayer at once. If that fetch does not succeed it throws
' CacheItemException, so a Report object exists only when its data loaded. GenerateReport then
' creates the RalnoRoReport over that data and calls the grid builder. The grid builder reads the
' report's page type, so it must run after _report is assigned.
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Rendering


Imports TELRAREL.Common.Interfaces
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Views
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Structs
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR


Namespace Reports.Project_DIHKPIPerformanceByComplexitySummary.Excel
Public Class Report
  Implements IReport


  ''' <summary>
  ''' Assigned only in GenerateReport, and each call replaces it with a fresh report rather than
  ''' adding to the previous one.
  ''' </summary>
  Private _report As RalnoRoReport
  Private ReadOnly _dateFrom As Date?
  Private ReadOnly _dateTo As Date?
  Private ReadOnly _projectComplexityID As Integer?
  Private ReadOnly _officeID_ServiceLineID As Integer?
  Private ReadOnly _officeID As Integer?
  Private ReadOnly _workflowTypeID As Integer?
  Private ReadOnly _hasNoParentProject As Boolean
  ''' <summary>
  ''' Holds the result of the data fetch made in the constructor; both the report and its grid
  ''' section are built from its Data.
  ''' </summary>
  Private ReadOnly _project_DIHKPIPerformanceByProjectComplexitySummaryListCacheItem As CacheItem


  Public ReadOnly Property DocumentFileName() As String Implements IReport.DocumentFileName
    Get
      Return "DIH Performance By Complexity Report"
    End Get
  End Property


  Public Sub New(DateFrom As Date?, DateTo As Date?, ProjectComplexityID As Integer?, OfficeID_ServiceLineID As Integer?, OfficeID As Integer?, WorkflowTypeID As Integer?, HasNoParentProject As Boolean)
    Me._dateFrom = DateFrom
    Me._dateTo = DateTo
    Me._projectComplexityID = ProjectComplexityID
    Me._officeID_ServiceLineID = OfficeID_ServiceLineID
    Me._officeID = OfficeID
    Me._workflowTypeID = WorkflowTypeID
    Me._hasNoParentProject = HasNoParentProject

    ' The data layer takes office, complexity, workflow type, the no-parent flag, Nothing, then
    ' service line, which is not this constructor's parameter order, so keep the positions aligned
    ' when either signature changes.
    Me._project_DIHKPIPerformanceByProjectComplexitySummaryListCacheItem = DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.Get(Me._dateFrom, Me._dateTo, Me._officeID, Me._projectComplexityID, Me._workflowTypeID, Me._hasNoParentProject, Nothing, Me._officeID_ServiceLineID)
    If Not Me._project_DIHKPIPerformanceByProjectComplexitySummaryListCacheItem.Success Then
      Throw New CacheItemException(Me._project_DIHKPIPerformanceByProjectComplexitySummaryListCacheItem)
    End If
  End Sub


  Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
    Me._report = New RalnoRoReport(PageTypes.A4_Landscape, Me._project_DIHKPIPerformanceByProjectComplexitySummaryListCacheItem.Data)

    Me.Project_DIHKPIPerformanceByProjectComplexitySummaryListGrid()

    Return Me._report
  End Function


  Private Sub Project_DIHKPIPerformanceByProjectComplexitySummaryListGrid()
    Dim gridSection As New GridSection(Me._report.PageType, Me._project_DIHKPIPerformanceByProjectComplexitySummaryListCacheItem.Data)
    gridSection.AddColumn(Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.PROJECTCOMPLEXITYNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Complexity", , , 120)
    gridSection.AddColumn(Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.INHOUSEKPIREPORTSTATUSNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Days In House" & vbCrLf & "Performance")
    ' Only the count columns get Sum totals; the n0 pattern shows 1234 as 1,234.
    gridSection.AddColumn(Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.PROJECTCOUNT, ColumnType.Number, ColumnSummaryType.Sum, AlignmentH.Right, "No of" & vbCrLf & "Projects", , , 90, , , "{0:n0}")
    ' The p1 pattern multiplies the stored fraction by 100 with one decimal, so 0.125 shows as
    ' 12.5%; percentage columns carry no summary.
    gridSection.AddColumn(Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.PROJECTPERCENT, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "%", , , 90, , , "{0:p1}")
    gridSection.AddColumn(Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.PROJECTTAXYEARCOUNT, ColumnType.Number, ColumnSummaryType.Sum, AlignmentH.Right, "No of Project" & vbCrLf & "Tax Years", , , 60, , , "{0:n0}")
    gridSection.AddColumn(Project_DIHKPIPerformanceByProjectComplexitySummaryList.Fields.PROJECTTAXYEARPERCENT, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "%", , , 90, , , "{0:p1}")
    Me._report.AddSection(gridSection, SpacerType.Medium)

  End Sub


End Class
End Namespace
