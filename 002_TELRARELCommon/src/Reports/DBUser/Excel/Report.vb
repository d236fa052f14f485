' Builds a landscape A4 grid report listing database users, with one row per record returned by
' the user-list query. The constructor stores the filters and runs the query once, throwing if it
' does not succeed. GenerateReport then creates the report object over that data and calls
' DBUser_ListGrid, which lays out the columns. DBUser_ListGrid reads the page type from the report
' just created, so it must run after the report is assigned.
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections

Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Reports.Framework
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures

Namespace Reports.DBUser.Excel

    Public Class Report
        Implements Interfaces.IReport

        ''' <summary>
        ''' Assigned only in GenerateReport, so it is Nothing until then, and each call replaces it
        ''' with a new report.
        ''' </summary>
        Dim _report As RalnoRoReport
        Private ReadOnly _dBSearchText As String
        Private ReadOnly _userRoleID As Integer?
        Private ReadOnly _filterTeamRoleID As Integer?
        Private ReadOnly _filterTaxAuthorityID As Integer?
        Private ReadOnly _isCompositeActive As Boolean
        ''' <summary>
        ''' Filled once in the constructor and never refetched, so repeated GenerateReport calls on
        ''' one instance render the same result set.
        ''' </summary>
        Private ReadOnly _dBUser_ListCacheItem As CacheItem
        ''' <summary>
        ''' Declared with Dim, so it is private, and no shown code changes it after initialisation.
        ''' </summary>
        Dim _DocumentFileName As String = "Users Report"
        Public ReadOnly Property DocumentFileName As String Implements Interfaces.IReport.DocumentFileName
            Get
                Return _DocumentFileName
            End Get
        End Property

        ''' <summary>
        ''' The filters are kept in fields, then passed to the query in a different order from the
        ''' parameter list: the role comes first, then a literal False, then tax authority before
        ''' team role. Keep that order if the signature changes.
        ''' </summary>
        Public Sub New(DBSearchText As String, UserRoleID As Integer?, FilterTeamRoleID As Integer?, FilterTaxAuthorityID As Integer?, IsCompositeActive As Boolean)
            _dBSearchText = DBSearchText
            _userRoleID = UserRoleID
            _filterTeamRoleID = FilterTeamRoleID
            _filterTaxAuthorityID = FilterTaxAuthorityID
            _isCompositeActive = IsCompositeActive

            _dBUser_ListCacheItem = RENNONOR.DataLayer.DBUser_List.Get(_dBSearchText, _userRoleID, False, _filterTaxAuthorityID, _filterTeamRoleID, _isCompositeActive)
            ' Failing here means a Report instance never exists without successful data, which is
            ' why GenerateReport does not check Success again.
            If Not _dBUser_ListCacheItem.Success Then
                Throw New CacheItemException(_dBUser_ListCacheItem, False, False)
            End If
        End Sub
        ''' <summary>
        ''' Both the report and the grid bind to the same Data from the cached query result.
        ''' </summary>
        Public Function GenerateReport() As RalnoRoReport Implements Interfaces.IReport.GenerateReport

            'Create report
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _dBUser_ListCacheItem.Data)

            'Add content
            DBUser_ListGrid()

            Return _report

        End Function

        ''' <summary>
        ''' Columns appear left to right in the order they are added, each taking a field key, a
        ''' column type, an alignment, a header and optional width and format arguments.
        ''' </summary>
        Private Sub DBUser_ListGrid()

            ' The page type comes from _report, so calling this before GenerateReport assigns it
            ' would fail on Nothing.
            Dim _gridSection As New GridSection(_report.PageType, _dBUser_ListCacheItem.Data, AbstractBorderType.Box, False, 8, False, Nothing, False, False, "Total")

            _gridSection.AddColumn(DBUser_List.Fields.USERNAME, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Left, "Username", , , 70)
            _gridSection.AddColumn(DBUser_List.Fields.DISPLAYNAME, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Left, "Display Name", , , 130)
            _gridSection.AddColumn(DBUser_List.Fields.USERINITIALS, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Left, "Initials", , , 60)
            _gridSection.AddColumn(DBUser_List.Fields.USERROLENAME, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Left, "TT User Rights", , , 100)
            _gridSection.AddColumn(DBUser_List.Fields.JOBTITLENAME, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Left, "Job Title", , , 100)
            _gridSection.AddColumn(DBUser_List.Fields.USERGROUPNAME, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Left, "Group", , , 100)
            _gridSection.AddColumn(DBUser_List.Fields.LOCATIONNAME, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Left, "Work Location", , , 100)
            _gridSection.AddColumn(DBUser_List.Fields.EMAILADDRESS, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Left, "Email Address", , , 250)
            ' With the n0 format a count of 1234 shows as 1,234 in an English-style culture, with
            ' no decimals.
            _gridSection.AddColumn(DBUser_List.Fields.ASSIGNEDPROJECTCOUNT, ColumnType.Numeric, ColumnSummaryType.None, AlignmentH.Right, "Projects" & vbNewLine & "Assigned", , , 60, , , "{0:n0}")
            ' vbNewLine splits the header over two lines, which keeps the narrow 60-wide column
            ' readable.
            _gridSection.AddColumn(DBUser_List.Fields.ISWORKINGTODAYORTOMORROW, ColumnType.TrueFalse, ColumnSummaryType.None, AlignmentH.Center, "Working Today" & vbNewLine & "or Tomorrow?", , , 60)
            ' The date is formatted as a two-digit day, a three-letter month and a four-digit
            ' year, even though the column type is TextBasic.
            _gridSection.AddColumn(DBUser_List.Fields.NEXTWORKINGDATE, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Center, "Next Day" & vbNewLine & "at Work", , , 120, , , "{0:dd MMM yyyy}")
            _gridSection.AddColumn(DBUser_List.Fields.STARTDATE, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Center, "Start" & vbNewLine & "Date", , , 120, , , "{0:dd MMM yyyy}")
            _gridSection.AddColumn(DBUser_List.Fields.ENDDATE, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Center, "End" & vbNewLine & "Date", , , 120, , , "{0:dd MMM yyyy}")
            _gridSection.AddColumn(DBUser_List.Fields.PTINNO, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Left, "PTIN" & vbNewLine & "Number", , , 90)
            _gridSection.AddColumn(DBUser_List.Fields.CAFNO, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Left, "EA/CAF" & vbNewLine & "Number", , , 90)
            _gridSection.AddColumn(DBUser_List.Fields.CPANO, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Left, "CPA" & vbNewLine & "Number", , , 90)
            _gridSection.AddColumn(DBUser_List.Fields.HASTWOFACTOR, ColumnType.TrueFalse, ColumnSummaryType.None, AlignmentH.Center, "Two" & vbNewLine & "Factor?", , , 60)
            _gridSection.AddColumn(DBUser_List.Fields.ISALLLOCKED, ColumnType.TrueFalse, ColumnSummaryType.None, AlignmentH.Center, "Locked?", , , 60)
            _gridSection.AddColumn(DBUser_List.Fields.ISTESTSYSTEMUSER, ColumnType.TrueFalse, ColumnSummaryType.None, AlignmentH.Center, "Test System User?", , , 60)
            ' HH gives a 24-hour clock, so half past two in the afternoon shows as 14:30.
            _gridSection.AddColumn(DBUser_List.Fields.LASTLOGINDATETIME, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Center, "Last Login" & vbNewLine & "Date/Time", , , 140, , , "{0:dd MMM yyyy HH:mm}")
            _gridSection.AddColumn(DBUser_List.Fields.USERSTATUSNAME, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Left, "Status", , , 150)
            ' The grid is added only after all columns are defined, with a 200-point spacer.
            _report.AddSection(_gridSection, SpacerType._0200_Points)

        End Sub

    End Class

End Namespace
