' Builds an assessor breakdown grid of project quality assessments for an optional date range, as
' an A4 landscape report. The constructor fetches the project quality report list at once,
' filtered only by the two dates, and throws a CacheItemException when the fetch does not succeed,
' so a constructed instance always holds successful data. GenerateReport wraps that data in a new
' RalnoRoReport and then calls ProjectQuality_ReportListGrid. That method binds one grid section
' to the same data, adds the assessor, project, team member, organisation, rating and notes
' columns, and attaches the grid to the report.
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Constants

Namespace Reports.ProjectQuality_AssessorBreakdown.Excel
    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Assigned only in GenerateReport. ProjectQuality_ReportListGrid reads its PageType and
        ''' adds to it, so that method must run after this field is set.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _dateFrom As Date?
        Private ReadOnly _dateTo As Date?
        ''' <summary>
        ''' Fetched once in the constructor. Every GenerateReport call reuses this data instead of
        ''' querying again.
        ''' </summary>
        Private ReadOnly _projectQuality_ReportListCacheItem As CacheItem

        Private _DocumentFileName As String
        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName
            Get
                Return _DocumentFileName
            End Get
        End Property
        Public Sub New(documentFileName As String, DateFrom As Date?, DateTo As Date?)
            _DocumentFileName = documentFileName
            _dateFrom = DateFrom
            _dateTo = DateTo

            ' Passes Nothing for the first six arguments and supplies only the date bounds, either
            ' of which may itself be Nothing.
            _projectQuality_ReportListCacheItem = RENNONOR.DataLayer.ProjectQuality_ReportList.Get(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, _dateFrom, _dateTo)
            ' Failing here keeps an unsuccessful result out of GenerateReport, which reads Data
            ' without checking Success.
            If _projectQuality_ReportListCacheItem.Success = False Then Throw New CacheItemException(_projectQuality_ReportListCacheItem, False, False)
        End Sub
        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            ' A new report object is created on each call, so repeated calls return separate
            ' reports built over the same fetched data.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _projectQuality_ReportListCacheItem.Data)

            ProjectQuality_ReportListGrid()

            Return _report
        End Function

        Private Sub ProjectQuality_ReportListGrid()
            Const GRIDSECTIONWIDTH As Integer = 8
            ' The grid is bound to the same Data as the report, and its total row is labelled
            ' "Total".
            Dim grid As New GridSection(_report.PageType, _projectQuality_ReportListCacheItem.Data, AbstractBorderType.BoxAndGridLines, False, GRIDSECTIONWIDTH, False, totalText:="Total")
            Dim col As DisplayColumn

            ' Columns appear in the order they are added. The assessor comes first because this
            ' layout groups the view by who made the assessment.
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.COMPLETEDUSERDISPLAYNAME, ColumnType.Text, headerText:="Assessor", cellContentAlign:=AlignmentH.Stretch, width:=150)
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.QUALITYTEAMROLENAME, ColumnType.Text, headerText:=$"Assessment{vbNewLine}Role", cellContentAlign:=AlignmentH.Stretch, width:=100)
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.PROJECTFULLNAME, ColumnType.Text, headerText:="Project", cellContentAlign:=AlignmentH.Stretch, width:=300)

            ' The column is typed Text but still formatted with the dd MMM yyyy pattern: two-digit
            ' day, abbreviated month name, four-digit year.
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.PROJECTCOMPLETEDDATE, ColumnType.Text, headerText:=$"Project{vbNewLine}Completed Date", cellContentAlign:=AlignmentH.Center, width:=100, dataFormat:="{0:dd MMM yyyy}")

            col = grid.AddColumn(ProjectQuality_ReportList.Fields.TEAMMEMBERUSERDISPLAYNAME, ColumnType.Text, headerText:="Team Member", cellContentAlign:=AlignmentH.Stretch, width:=150)
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.TEAMROLENAME, ColumnType.Text, headerText:="Team Role", cellContentAlign:=AlignmentH.Stretch, width:=100)

            col = grid.AddColumn(ProjectQuality_ReportList.Fields.JOBTITLENAME, ColumnType.Text, headerText:=$"Job{vbNewLine}Title", cellContentAlign:=AlignmentH.Stretch, width:=150)
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.JOBTITLEGROUPNAME, ColumnType.Text, headerText:=$"Job Title{vbNewLine}Peer Group", cellContentAlign:=AlignmentH.Stretch, width:=150)
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.PARENTUSERGROUPNAME, ColumnType.Text, headerText:="Group", cellContentAlign:=AlignmentH.Stretch, width:=150)
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.LOCATIONNAME, ColumnType.Text, headerText:=$"Current Work{vbNewLine}Location", cellContentAlign:=AlignmentH.Stretch, width:=100)

            ' The average always shows two decimals, so 1234.5 renders as "1,234.50". The three
            ' individual ratings use 0.###, which drops trailing zeros, so 4.5 renders as "4.5"
            ' and 4 as "4".
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.AVERAGEQUALITYRATING, ColumnType.Numeric, headerText:=$"Avg Quality{vbNewLine}Rating", cellContentAlign:=AlignmentH.Right, width:=100, dataFormat:="{0:###,0.00}")
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.WORKQUALITYRATING, ColumnType.Numeric, headerText:=$"Quality of{vbNewLine}Work", cellContentAlign:=AlignmentH.Right, width:=100, dataFormat:="{0:###,0.###}")
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.PAPERQUALITYRATING, ColumnType.Numeric, headerText:=$"Quality of{vbNewLine}Working Paper", cellContentAlign:=AlignmentH.Right, width:=100, dataFormat:="{0:###,0.###}")
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.COMMSQUALITYRATING, ColumnType.Numeric, headerText:=$"Comms & Critical{vbNewLine}Thinking", cellContentAlign:=AlignmentH.Right, width:=100, dataFormat:="{0:###,0.###}")

            ' Notes go last with the widest column (500), so the long free text does not push the
            ' numeric columns apart.
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.ASSESSMENTNOTES, ColumnType.Text, headerText:="Assessment Notes", cellContentAlign:=AlignmentH.Stretch, width:=500)

            ' The grid only becomes part of the output once it is added here.
            _report.AddSection(grid)
        End Sub
    End Class
End Namespace
