' Builds a report of quality-assessment figures per assessor over an optional date range. The
' constructor fetches the rows once through the data layer and throws if that fetch failed.
' GenerateReport then wraps the same fetched data in an A4 landscape report and adds one grid
' section. That grid maps each list field to a header and a number format.
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports SectionConstants = RalnoRo.Reporting.Constants.Sections
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures

Namespace Reports.ProjectQuality_ByAssessor.Excel
    Public Class Report : Implements RalnoRo.Reporting.Interfaces.IReport
        ''' <summary>
        ''' Assigned afresh by each GenerateReport call, and read by the grid builder for its page
        ''' type, so it holds nothing usable until GenerateReport has run.
        ''' </summary>
        Private _report As RalnoRoReport
        ''' <summary>
        ''' The nullable bounds are kept only to pass to the data fetch in the constructor, and
        ''' nothing else reads them.
        ''' </summary>
        Private ReadOnly _dateFrom, _dateTo As Date?
        ''' <summary>
        ''' Holds the result of the single fetch: its Data feeds both the report and the grid, and
        ''' its Success flag is checked before the constructor returns.
        ''' </summary>
        Private ReadOnly _projectQuality_ByAssessorListCacheItem As TELRAREL.Common.DAL.Framework.CacheItem
        ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

        Public Sub New(ByVal documentFileName As String, ByVal DateFrom As Date?, ByVal DateTo As Date?)
            Me.DocumentFileName = documentFileName
            _dateFrom = DateFrom
            _dateTo = DateTo

            ' Data is loaded eagerly, so the date range is fixed for the life of the object. A
            ' failed load throws CacheItemException, so no Report instance reaches the caller.
            _projectQuality_ByAssessorListCacheItem = DataLayer.ProjectQuality_ByAssessorList.Get(_dateFrom, _dateTo)
            If Not _projectQuality_ByAssessorListCacheItem.Success Then
                Throw New CacheItemException(_projectQuality_ByAssessorListCacheItem)
            End If
        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
            ' A new report object is built on every call, so calling twice gives two independent
            ' reports over the same fetched data.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _projectQuality_ByAssessorListCacheItem.Data)

            ' Must come after _report is assigned, because the grid reads _report.PageType and
            ' then adds itself to _report.
            ProjectQuality_ByAssessorListGrid()

            Return _report
        End Function


        Private Sub ProjectQuality_ByAssessorListGrid()
            ' The grid binds to the same data set the report was created with, and the remaining
            ' positional arguments go to the library as they stand.
            Dim grid As New GridSection(Me._report.PageType, Me._projectQuality_ByAssessorListCacheItem.Data,
                                        AbstractBorderType.All, False, 8,
                                        False, Nothing, False, False, "Total")

            grid.AddColumn(ProjectQuality_ByAssessorList.Fields.COMPLETEDUSERDISPLAYNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Assessor", "", , 150)
            ' The n0 format shows whole numbers with group separators, e.g. 1234 becomes "1,234".
            grid.AddColumn(ProjectQuality_ByAssessorList.Fields.TOTALRATINGCOUNT, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Total Quality" & vbCrLf & "Assessments", "", , 100, , , "{0:n0}")
            ' The ###,0.00 format keeps two decimals with group separators, e.g. 3.456 becomes
            ' "3.46" and 1234.5 becomes "1,234.50". vbCrLf splits the header over two lines.
            grid.AddColumn(ProjectQuality_ByAssessorList.Fields.AVERAGEQUALITYRATING, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Avg Quality" & vbCrLf & "Rating", "", , 100, , , "{0:###,0.00}")
            grid.AddColumn(ProjectQuality_ByAssessorList.Fields.AVERAGEWORKQUALITYRATING, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Avg Quality" & vbCrLf & "of Work", "", , 100, , , "{0:###,0.00}")
            grid.AddColumn(ProjectQuality_ByAssessorList.Fields.AVERAGEPAPERQUALITYRATING, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Avg Quality" & vbCrLf & "of Working Paper", "", , 100, , , "{0:###,0.00}")
            grid.AddColumn(ProjectQuality_ByAssessorList.Fields.AVERAGECOMMSQUALITYRATING, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Avg Comms &" & vbCrLf & "Critical Thinking", "", , 100, , , "{0:###,0.00}")
            grid.AddColumn(ProjectQuality_ByAssessorList.Fields.AVERAGEPEERGROUPQUALITYRATING, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Avg Peer Group" & vbCrLf & "Quality Rating", "", , 100, , , "{0:###,0.00}")
            grid.AddColumn(ProjectQuality_ByAssessorList.Fields.AVERAGEPEERGROUPWORKQUALITYRATING, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Avg Peer Group" & vbCrLf & "Quality of Work", "", , 100, , , "{0:###,0.00}")
            grid.AddColumn(ProjectQuality_ByAssessorList.Fields.AVERAGEPEERGROUPPAPERQUALITYRATING, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Avg Peer Group" & vbCrLf & "Quality of Working Paper", "", , 100, , , "{0:###,0.00}")
            grid.AddColumn(ProjectQuality_ByAssessorList.Fields.AVERAGEPEERGROUPCOMMSQUALITYRATING, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Avg Peer Group" & vbCrLf & "Comms & Critical Thinking", "", , 100, , , "{0:###,0.00}")

            Me._report.AddSection(grid)
        End Sub

    End Class
End Namespace
