' Builds an A4 landscape report of efficiency hours for each team member from one data load made
' in the constructor. The constructor stores the filter values, fetches the matching rows and
' throws CacheItemException if the fetch did not succeed, so a Report exists only once its data is
' in hand. GenerateReport then wraps that data in a fresh RalnoRoReport and adds a single grid
' section. The grid maps fields of the ProjectEfficiency_ByTeamMemberList silo to headers, widths
' and formats. Only the hour columns marked Sum ask for a summary.
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Reports.ProjectEfficiency_ByTeamMember.Excel
    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

#Region " Parameters "

        ''' <summary>
        ''' Stays Nothing until GenerateReport assigns it, and the grid builder reads its PageType,
        ''' so the builder must run after that assignment.
        ''' </summary>
        Private _report As RalnoRoReport

        ' Parameters
        Private ReadOnly _dateFrom As Date?
        ''' <summary>
        ''' Optional date range; either end may be Nothing and is handed to the data layer
        ''' unchanged.
        ''' </summary>
        Private ReadOnly _dateTo As Date?
        Private ReadOnly _isComplete As Boolean
        Private ReadOnly _isNotComplete As Boolean
        ''' <summary>
        ''' Nullable ID filters; any filter left as Nothing is passed through as Nothing.
        ''' </summary>
        Private ReadOnly _teamMemberUID As Integer?
        Private ReadOnly _locationID As Integer?
        Private ReadOnly _officeID_ServiceLineID As Integer?
        Private ReadOnly _officeID As Integer?
        Private ReadOnly _isTeamMemberActive As Boolean

        ' Cache Items
        Private ReadOnly _projectEfficiency_ByTeamMemberListCacheItem As CacheItem

#End Region

#Region " Public Properties "

        Public ReadOnly Property DocumentFileName As String = "Team Member Efficiency Hours Report" Implements Interfaces.IReport.DocumentFileName

#End Region

#Region " Constructors "

        Public Sub New(DateFrom As Date?, DateTo As Date?, IsComplete As Boolean, IsNotComplete As Boolean, TeamMemberUID As Integer?, LocationID As Integer?, OfficeID_ServiceLineID As Integer?, OfficeID As Integer?, IsTeamMemberActive As Boolean)
            _dateFrom = DateFrom
            _dateTo = DateTo
            _isComplete = IsComplete
            _isNotComplete = IsNotComplete
            _teamMemberUID = TeamMemberUID
            _locationID = LocationID
            _officeID_ServiceLineID = OfficeID_ServiceLineID
            _officeID = OfficeID
            _isTeamMemberActive = IsTeamMemberActive
            ' Loading here rather than in GenerateReport makes data failures surface when the
            ' report object is created. The arguments are positional and not in field order: the
            ' not-complete flag comes first, the complete flag near the end, and two slots receive
            ' Nothing. Reordering them would silently change the filter.
            _projectEfficiency_ByTeamMemberListCacheItem = RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.Get(_isNotComplete, Nothing, _locationID, _officeID, _officeID_ServiceLineID, Nothing, _teamMemberUID, _dateFrom, _dateTo, _isComplete, _isTeamMemberActive)
            ' Stops construction on an unsuccessful load, so GenerateReport never runs against
            ' missing Data.
            If Not _projectEfficiency_ByTeamMemberListCacheItem.Success Then Throw New CacheItemException(_projectEfficiency_ByTeamMemberListCacheItem)
        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Each call builds a new report over the same cached data, so calling it twice yields two
        ''' separate reports rather than appending sections to one.
        ''' </summary>
        Public Function GenerateReport() As RalnoRoReport Implements Interfaces.IReport.GenerateReport
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _projectEfficiency_ByTeamMemberListCacheItem.Data)

            ' Add sections.
            ProjectEfficiency_ByTeamMemberListGrid()

            Return _report
        End Function

#End Region

#Region " Report Builder "

        Private Sub ProjectEfficiency_ByTeamMemberListGrid()
            ' The grid takes the report's page type so its layout follows the landscape page.
            ' "Total" is the last positional argument, and it is given alongside the columns that
            ' request ColumnSummaryType.Sum.
            Dim projectEfficiency_ByTeamMemberListGrid As New Sections.GridSection(_report.PageType, _projectEfficiency_ByTeamMemberListCacheItem.Data, AbstractBorderType.BoxAll, False, 8, False, Nothing, False, False, "Total")

            ' Add columns.
            projectEfficiency_ByTeamMemberListGrid.AddColumn(Silos.ProjectEfficiency_ByTeamMemberList.Fields.TEAMMEMBERUSERDISPLAYNAME, ColumnType.TextNoCtrl, ColumnSummaryType.None, AlignmentH.Left, "Team Member", fieldWidth:=150)
            projectEfficiency_ByTeamMemberListGrid.AddColumn(Silos.ProjectEfficiency_ByTeamMemberList.Fields.JOBTITLENAME, ColumnType.TextNoCtrl, ColumnSummaryType.None, AlignmentH.Left, "Job Title", fieldWidth:=150)
            projectEfficiency_ByTeamMemberListGrid.AddColumn(Silos.ProjectEfficiency_ByTeamMemberList.Fields.JOBTITLEGROUPNAME, ColumnType.TextNoCtrl, ColumnSummaryType.None, AlignmentH.Left, header:="Job Title" & vbNewLine & "Peer Group", fieldWidth:=150)
            ' {0:n0} drops the decimals and adds group separators, so a target of 1234.4 displays
            ' as 1,234 even though the column type is Decimal2; vbNewLine splits the header over
            ' two lines.
            projectEfficiency_ByTeamMemberListGrid.AddColumn(Silos.ProjectEfficiency_ByTeamMemberList.Fields.TARGETEFFICIENCYHOURS, ColumnType.Decimal2, ColumnSummaryType.None, AlignmentH.Right, header:="Target" & vbNewLine & "Efficiency Hours", fieldWidth:=60, fieldFormat:="{0:n0}")
            projectEfficiency_ByTeamMemberListGrid.AddColumn(Silos.ProjectEfficiency_ByTeamMemberList.Fields.USERGROUPNAME, ColumnType.TextNoCtrl, ColumnSummaryType.None, AlignmentH.Left, "Group", fieldWidth:=120)
            projectEfficiency_ByTeamMemberListGrid.AddColumn(Silos.ProjectEfficiency_ByTeamMemberList.Fields.LOCATIONNAME, ColumnType.TextNoCtrl, ColumnSummaryType.None, AlignmentH.Left, header:="Current Work" & vbNewLine & "Location", fieldWidth:=120)
            projectEfficiency_ByTeamMemberListGrid.AddColumn(Silos.ProjectEfficiency_ByTeamMemberList.Fields.ISTEAMMEMBERACTIVE, ColumnType.Boolean, ColumnSummaryType.None, AlignmentH.Center, "Active?", fieldWidth:=90)
            ' {0:###,0.00} keeps two decimals and always shows a leading digit: 1234.5 displays as
            ' 1,234.50 and 0 as 0.00. This column and the other pending-hour columns are summed.
            projectEfficiency_ByTeamMemberListGrid.AddColumn(Silos.ProjectEfficiency_ByTeamMemberList.Fields.TOTALPENDINGWORKABLEURGENTEFFICIENCYHOURS, ColumnType.Decimal2, ColumnSummaryType.Sum, AlignmentH.Right, header:="Pending Urgent To Do" & vbNewLine & "Efficiency Hours", fieldWidth:=90, fieldFormat:="{0:###,0.00}")
            projectEfficiency_ByTeamMemberListGrid.AddColumn(Silos.ProjectEfficiency_ByTeamMemberList.Fields.TOTALPENDINGWORKABLENONURGENTEFFICIENCYHOURS, ColumnType.Decimal2, ColumnSummaryType.Sum, AlignmentH.Right, header:="Pending Non Urgent To Do" & vbNewLine & "Efficiency Hours", fieldWidth:=90, fieldFormat:="{0:###,0.00}")
            projectEfficiency_ByTeamMemberListGrid.AddColumn(Silos.ProjectEfficiency_ByTeamMemberList.Fields.TOTALPENDINGNOTWORKABLEEFFICIENCYHOURS, ColumnType.Decimal2, ColumnSummaryType.Sum, AlignmentH.Right, header:="Pending Other" & vbNewLine & "Efficiency Hours", fieldWidth:=90, fieldFormat:="{0:###,0.00}")
            projectEfficiency_ByTeamMemberListGrid.AddColumn(Silos.ProjectEfficiency_ByTeamMemberList.Fields.TOTALPENDINGEFFICIENCYHOURS, ColumnType.Decimal2, ColumnSummaryType.Sum, AlignmentH.Right, header:="Total Pending" & vbNewLine & "Efficiency Hours", fieldWidth:=90, fieldFormat:="{0:###,0.00}")
            projectEfficiency_ByTeamMemberListGrid.AddColumn(Silos.ProjectEfficiency_ByTeamMemberList.Fields.TOTALEFFICIENCYHOURS, ColumnType.Decimal2, ColumnSummaryType.Sum, AlignmentH.Right, header:="Credited" & vbNewLine & "Efficiency Hours", fieldWidth:=90, fieldFormat:="{0:###,0.00}")
            ' Left unsummed, like the target column, because adding up per-member averages would
            ' not give a meaningful total.
            projectEfficiency_ByTeamMemberListGrid.AddColumn(Silos.ProjectEfficiency_ByTeamMemberList.Fields.AVERAGEPEERGROUPEFFICIENCYHOURS, ColumnType.Decimal2, ColumnSummaryType.None, AlignmentH.Right, header:="Avg Peer Group" & vbNewLine & "Efficiency Hours", fieldWidth:=90, fieldFormat:="{0:###,0.00}")
            projectEfficiency_ByTeamMemberListGrid.AddColumn(Silos.ProjectEfficiency_ByTeamMemberList.Fields.TOTALTIMESHEETHOURS, ColumnType.Decimal2, ColumnSummaryType.Sum, AlignmentH.Right, header:="Timesheet" & vbNewLine & "Hours", fieldWidth:=90, fieldFormat:="{0:###,0.00}")

            ' Add the section to the report.
            _report.AddSection(projectEfficiency_ByTeamMemberListGrid)
        End Sub

#End Region

    End Class
End Namespace
