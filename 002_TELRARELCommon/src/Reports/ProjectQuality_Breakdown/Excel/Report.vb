' Builds a per-project quality breakdown for an optional team member, team role and date range, as
' an A4 landscape report. The constructor fetches the project quality report list at once with
' those four filters and throws a CacheItemException when the fetch does not succeed.
' GenerateReport wraps the fetched data in a new RalnoRoReport and calls
' ProjectQuality_ReportListGrid, which binds one grid to the same data and attaches it. Compared
' with the assessor layout, project details lead, the assessor column comes last, and the average
' rating shows one decimal.
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Constants

Namespace Reports.ProjectQuality_Breakdown.Excel
    Public Class Report
        Implements IReport
        ''' <summary>
        ''' Set only by GenerateReport, and it must exist before ProjectQuality_ReportListGrid reads
        ''' its PageType.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _teamMemberUID As Integer?
        Private ReadOnly _dateFrom As Date?
        Private ReadOnly _dateTo As Date?
        Private ReadOnly _teamRoleID As Integer?
        ''' <summary>
        ''' Fetched once in the constructor. Each report generated from this instance shares the
        ''' data.
        ''' </summary>
        Private ReadOnly _projectQuality_ReportListCacheItem As CacheItem

        Private _DocumentFileName As String
        Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName
            Get
                Return _DocumentFileName
            End Get
        End Property
        Public Sub New(documentFileName As String, TeamMemberUID As Integer?, DateFrom As Date?, DateTo As Date?, TeamRoleID As Integer?)
            _DocumentFileName = documentFileName
            _teamMemberUID = TeamMemberUID
            _dateFrom = DateFrom
            _dateTo = DateTo
            _teamRoleID = TeamRoleID

            ' The third and fourth arguments carry the team member UID and team role ID, and the
            ' last two carry the dates. Each of these nullable values is forwarded as given, and
            ' the remaining arguments are Nothing.
            _projectQuality_ReportListCacheItem = RENNONOR.DataLayer.ProjectQuality_ReportList.Get(Nothing, Nothing, _teamMemberUID, _teamRoleID, Nothing, Nothing, _dateFrom, _dateTo)
            ' Failing here keeps an unsuccessful result out of GenerateReport, which uses Data
            ' directly.
            If _projectQuality_ReportListCacheItem.Success = False Then Throw New CacheItemException(_projectQuality_ReportListCacheItem, False, False)
        End Sub
        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            ' A new report is made per call over the same cached data.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _projectQuality_ReportListCacheItem.Data)

            ProjectQuality_ReportListGrid()

            Return _report
        End Function

        Private Sub ProjectQuality_ReportListGrid()
            Const GRIDSECTIONWIDTH As Integer = 8
            ' The grid is bound to the fetched Data, and its total row is labelled "Total".
            Dim grid As New GridSection(_report.PageType, _projectQuality_ReportListCacheItem.Data, AbstractBorderType.BoxAndGridLines, False, GRIDSECTIONWIDTH, False, totalText:="Total")
            Dim col As DisplayColumn

            col = grid.AddColumn(ProjectQuality_ReportList.Fields.PROJECTFULLNAME, ColumnType.Text, headerText:="Project", cellContentAlign:=AlignmentH.Stretch, width:=300)
            ' A text-typed column with the dd MMM yyyy date pattern, made wider (120) than in the
            ' assessor layout.
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.PROJECTCOMPLETEDDATE, ColumnType.Text, headerText:=$"Project{vbNewLine}Completed Date", cellContentAlign:=AlignmentH.Center, width:=120, dataFormat:="{0:dd MMM yyyy}")
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.TEAMROLENAME, ColumnType.Text, headerText:="Team Role", cellContentAlign:=AlignmentH.Stretch, width:=100)

            ' One fixed decimal here, so 1234.5 renders as "1,234.5" and 3.27 as "3.3". The
            ' individual ratings below drop trailing zeros instead.
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.AVERAGEQUALITYRATING, ColumnType.Numeric, headerText:=$"Avg Quality{vbNewLine}Rating", cellContentAlign:=AlignmentH.Right, width:=100, dataFormat:="{0:###,0.0}")
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.WORKQUALITYRATING, ColumnType.Numeric, headerText:=$"Quality of{vbNewLine}Work", cellContentAlign:=AlignmentH.Right, width:=100, dataFormat:="{0:###,0.###}")
            ' The header's second line begins with a space before "Working Paper".
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.PAPERQUALITYRATING, ColumnType.Numeric, headerText:=$"Quality of{vbNewLine} Working Paper", cellContentAlign:=AlignmentH.Right, width:=100, dataFormat:="{0:###,0.###}")
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.COMMSQUALITYRATING, ColumnType.Numeric, headerText:=$"Comms & Critical{vbNewLine}Thinking", cellContentAlign:=AlignmentH.Right, width:=100, dataFormat:="{0:###,0.###}")

            col = grid.AddColumn(ProjectQuality_ReportList.Fields.ASSESSMENTNOTES, ColumnType.Text, headerText:="Assessment Notes", cellContentAlign:=AlignmentH.Stretch, width:=500)
            ' The assessor column is placed after the notes, reversing the assessor layout where
            ' it comes first.
            col = grid.AddColumn(ProjectQuality_ReportList.Fields.COMPLETEDUSERDISPLAYNAME, ColumnType.Text, headerText:="Assessor", cellContentAlign:=AlignmentH.Stretch, width:=150)

            ' The grid appears in the output only after being added here.
            _report.AddSection(grid)
        End Sub
    End Class
End Namespace
