' Builds a landscape A4 row-level report of projects with their complexity, line of service,
' office, workflow type and team role. Each row shows days spent in the role against that role's
' KPI target, plus a performance status. The constructor takes a team role filter in place of the
' complexity and service line filters used by the summary reports. It fetches the list through
' DataLayer and throws CacheItemException on failure. GenerateReport creates the RalnoRoReport and
' then lays out the eleven-column grid from the same data.
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Rendering

Imports System.Drawing

Imports TELRAREL.Common.Interfaces
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Views
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Structs
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR


Namespace Reports.Project_DIRKPIPerformance.Excel
Public Class Report
  Implements IReport


  Private _report As RalnoRoReport
  Private ReadOnly _dateFrom As Date?
  Private ReadOnly _dateTo As Date?
  Private ReadOnly _teamRoleID As Integer?
  Private ReadOnly _officeID As Integer?
  Private ReadOnly _workflowTypeID As Integer?
  ''' <summary>
  ''' Passed unchanged to the data layer as a filter flag; the grid separately displays each row's
  ''' HASPARENTPROJECT value.
  ''' </summary>
  Private ReadOnly _hasNoParentProject As Boolean
  Private ReadOnly _project_DIRKPIPerformanceListCacheItem As CacheItem

#Region "Properties"

  Public ReadOnly Property DocumentFileName() As String Implements IReport.DocumentFileName
    Get
      Return "DIR Performance Breakdown Report"
    End Get
  End Property

#End Region


  Public Sub New(DateFrom As Date?, DateTo As Date?, TeamRoleID As Integer?, OfficeID As Integer?, WorkflowTypeID As Integer?, HasNoParentProject As Boolean)
    Me._dateFrom = DateFrom
    Me._dateTo = DateTo
    Me._teamRoleID = TeamRoleID
    Me._officeID = OfficeID
    Me._workflowTypeID = WorkflowTypeID
    Me._hasNoParentProject = HasNoParentProject

    ' The data layer takes team role last, after the no-parent flag, whereas the constructor
    ' receives it third.
    Me._project_DIRKPIPerformanceListCacheItem = DataLayer.Project_DIRKPIPerformanceList.Get(Me._dateFrom, Me._dateTo, Me._officeID, Me._workflowTypeID, Me._hasNoParentProject, Me._teamRoleID)
    If Not Me._project_DIRKPIPerformanceListCacheItem.Success Then
      Throw New CacheItemException(Me._project_DIRKPIPerformanceListCacheItem)
    End If
  End Sub


  Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
    Me._report = New RalnoRoReport(PageTypes.A4_Landscape, Me._project_DIRKPIPerformanceListCacheItem.Data)

    Me.Project_DIRKPIPerformanceListGrid()

    Return Me._report
  End Function


  ''' <summary>
  ''' Requires _report to be set, since the section takes its page type from it; columns appear in
  ''' the order they are added.
  ''' </summary>
  Private Sub Project_DIRKPIPerformanceListGrid()
    Dim gridSection As New GridSection(Me._report.PageType, Me._project_DIRKPIPerformanceListCacheItem.Data)
    gridSection.AddColumn(Project_DIRKPIPerformanceList.Fields.PROJECTFULLNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Project", , , 200)
    gridSection.AddColumn(Project_DIRKPIPerformanceList.Fields.PROJECTCOMPLEXITYNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Complexity", , , 120)
    gridSection.AddColumn(Project_DIRKPIPerformanceList.Fields.OFFICEID_SERVICELINENAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Line of" + vbCrLf + "Service", , , 120)
    gridSection.AddColumn(Project_DIRKPIPerformanceList.Fields.OFFICENAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Office", , , 120)
    gridSection.AddColumn(Project_DIRKPIPerformanceList.Fields.WORKFLOWTYPENAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Workflow" + vbCrLf + "Type", , , 120)
    gridSection.AddColumn(Project_DIRKPIPerformanceList.Fields.COMPLETEDDATE, ColumnType.String, ColumnSummaryType.None, AlignmentH.Center, "Completed" + vbCrLf + "Date", , , 90, , , "{0:dd MMM yyyy}")
    gridSection.AddColumn(Project_DIRKPIPerformanceList.Fields.HASPARENTPROJECT, ColumnType.Boolean, ColumnSummaryType.None, AlignmentH.Center, "Child" + vbCrLf + "Project?", , , 60)
    gridSection.AddColumn(Project_DIRKPIPerformanceList.Fields.TEAMROLENAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Team Role", , , 140)
    ' Days In Role is the only summed column; ###,0.### keeps up to three decimals with grouping,
    ' so 1234.5 shows as 1,234.5 and 2 shows as 2.
    gridSection.AddColumn(Project_DIRKPIPerformanceList.Fields.TEAMROLEDAYS, ColumnType.Number, ColumnSummaryType.Sum, AlignmentH.Right, "Days In Role", , , 60, , , "{0:###,0.###}")

    ' The KPI target is left unsummed, so the footer totals only actual days; n0 rounds it to a
    ' whole number, so 7.6 shows as 8.
    gridSection.AddColumn(Project_DIRKPIPerformanceList.Fields.ROLEKPIDAYS, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Days In Role" + vbCrLf + "KPI Target", , , 60, , , "{0:n0}")
    gridSection.AddColumn(Project_DIRKPIPerformanceList.Fields.ROLEKPIREPORTSTATUSNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Days In Role" + vbCrLf + "Performance", , , 160)

    Me._report.AddSection(gridSection, SpacerType.Medium)
  End Sub


End Class
End Namespace
