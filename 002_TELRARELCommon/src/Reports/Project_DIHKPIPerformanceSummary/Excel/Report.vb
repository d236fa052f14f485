' Builds a portrait A4 grid report of project counts and project-tax-year counts per days-in-house
' performance status, without the complexity breakdown. Filters are stored and the data is fetched
' in the constructor, which throws CacheItemException when the summary list fetch fails.
' GenerateReport can therefore assume the data is present. It creates the RalnoRoReport first and
' then adds the grid, whose section needs that report's page type.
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


Namespace Reports.Project_DIHKPIPerformanceSummary.Excel
Public Class Report
  Implements IReport


  ''' <summary>
  ''' Nothing until GenerateReport runs; Project_DIHKPIPerformanceSummaryListGrid dereferences it,
  ''' so it may only be called after the report is created.
  ''' </summary>
  Private _report As RalnoRoReport
  Private ReadOnly _dateFrom As Date?
  Private ReadOnly _dateTo As Date?
  Private ReadOnly _projectComplexityID As Integer?
  Private ReadOnly _officeID_ServiceLineID As Integer?
  Private ReadOnly _officeID As Integer?
  Private ReadOnly _workflowTypeID As Integer?
  Private ReadOnly _hasNoParentProject As Boolean
  Private ReadOnly _project_DIHKPIPerformanceSummaryListCacheItem As CacheItem


  Public ReadOnly Property DocumentFileName() As String Implements IReport.DocumentFileName
    Get
      Return "DIH Peformance Report"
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

    ' Here the data layer takes workflow type before complexity, the reverse of the
    ' complexity-summary report, so check each call site against its own signature.
    Me._project_DIHKPIPerformanceSummaryListCacheItem = DataLayer.Project_DIHKPIPerformanceSummaryList.Get(Me._dateFrom, Me._dateTo, Me._officeID, Me._workflowTypeID, Me._projectComplexityID, Me._hasNoParentProject, Me._officeID_ServiceLineID)
    If Not Me._project_DIHKPIPerformanceSummaryListCacheItem.Success Then
      Throw New CacheItemException(Me._project_DIHKPIPerformanceSummaryListCacheItem)
    End If
  End Sub


  Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
    ' Uses portrait pages, unlike the complexity summary, and hands the report the same cached
    ' Data that the grid section later reads.
    Me._report = New RalnoRoReport(PageTypes.A4_Portrait, Me._project_DIHKPIPerformanceSummaryListCacheItem.Data)

    Me.Project_DIHKPIPerformanceSummaryListGrid()

    Return Me._report
  End Function


  Private Sub Project_DIHKPIPerformanceSummaryListGrid()
    Dim gridSection As New GridSection(Me._report.PageType, Me._project_DIHKPIPerformanceSummaryListCacheItem.Data)
    gridSection.AddColumn(Project_DIHKPIPerformanceSummaryList.Fields.INHOUSEKPIREPORTSTATUSNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Days In House" & vbCrLf & "Performance")
    ' Only the two count columns are totalled with Sum; n0 renders 2500 as 2,500.
    gridSection.AddColumn(Project_DIHKPIPerformanceSummaryList.Fields.PROJECTCOUNT, ColumnType.Number, ColumnSummaryType.Sum, AlignmentH.Right, "No of" & vbCrLf & "Projects", , , 60, , , "{0:n0}")
    ' p1 scales the stored fraction by 100 with one decimal, so 0.4 shows as 40.0%; percentages
    ' carry no summary because their sum would not be a share of the total.
    gridSection.AddColumn(Project_DIHKPIPerformanceSummaryList.Fields.PROJECTPERCENT, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "%", , , 60, , , "{0:p1}")
    gridSection.AddColumn(Project_DIHKPIPerformanceSummaryList.Fields.PROJECTTAXYEARCOUNT, ColumnType.Number, ColumnSummaryType.Sum, AlignmentH.Right, "No of Project" & vbCrLf & "Tax Years", , , 60, , , "{0:n0}")
    gridSection.AddColumn(Project_DIHKPIPerformanceSummaryList.Fields.PROJECTTAXYEARPERCENT, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "%", , , 60, , , "{0:p1}")
    Me._report.AddSection(gridSection, SpacerType.Medium)

  End Sub


End Class
End Namespace
