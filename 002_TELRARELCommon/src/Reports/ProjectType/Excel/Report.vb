' Builds a one-grid listing of project types, filtered by tax authority, extension type and an
' active flag. The constructor fetches the rows through the data layer straight away and throws if
' the fetch did not succeed, so a constructed instance always holds successful data.
' GenerateReport then wraps that data in an A4 landscape report and calls ProjectTypeGrid, which
' defines the columns and attaches the grid to the report held in _report.
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers

Namespace Reports.ProjectType.Excel

    Public Class Report
        Implements IReport
        ''' <summary>
        ''' Only GenerateReport sets this field, and ProjectTypeGrid reads it, so the grid method
        ''' only works after GenerateReport has created the report.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _taxAuthorityID As Integer?
        Private ReadOnly _filterExtensionTypeID As Integer?
        Private ReadOnly _isActive As Boolean
        ''' <summary>
        ''' Loaded once in the constructor, so every GenerateReport call renders the same rows
        ''' without fetching again.
        ''' </summary>
        Private ReadOnly _projectTypeCacheItem As CacheItem
        Public ReadOnly Property DocumentFileName() As String Implements IReport.DocumentFileName
            Get
                Return "Project Type Report"
            End Get
        End Property

        Public Sub New(ByVal TaxAuthorityID As Integer?, ByVal FilterExtensionTypeID As Integer?, ByVal IsActive As Boolean)
            _taxAuthorityID = TaxAuthorityID
            _filterExtensionTypeID = FilterExtensionTypeID
            _isActive = IsActive

            _projectTypeCacheItem = DataLayer.ProjectType.Get(_isActive, taxAuthorityID:=_taxAuthorityID, filterExtensionTypeID:=_filterExtensionTypeID)

            ' When the data layer reports failure, the failed cache item is handed to the
            ' exception and no instance is created.
            If Not _projectTypeCacheItem.Success Then Throw New CacheItemException(_projectTypeCacheItem)
        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            ' Each call creates a new report that replaces any earlier one, so repeated calls give
            ' separate reports over the same data.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _projectTypeCacheItem.Data)

            ProjectTypeGrid()

            Return _report
        End Function

        Private Sub ProjectTypeGrid()
            ' The grid reads the same data set the report was built on; no column below requests a
            ' summary type, so nothing is summed beside the "Total" label.
            Dim section As New GridSection(_report.PageType, _projectTypeCacheItem.Data, AbstractBorderType.All, summaryLabel:="Total")

            section.AddColumn(DAL.Silos.ProjectType.Fields.TAXAUTHORITYNAME, ColumnType._String, justification:=AlignmentH.Left, fieldHeading:="Tax Authority", fieldWidth:=90)
            section.AddColumn(DAL.Silos.ProjectType.Fields.PROJECTTYPECODE, ColumnType._String, justification:=AlignmentH.Left, fieldHeading:="Code", fieldWidth:=150)
            section.AddColumn(DAL.Silos.ProjectType.Fields.PROJECTTYPENAME, ColumnType._String, justification:=AlignmentH.Left, fieldHeading:="Project Type Name", fieldWidth:=280)
            ' vbCrLf puts the heading on two lines.
            section.AddColumn(DAL.Silos.ProjectType.Fields.DEFAULTFILINGMETHODNAME, ColumnType._String, justification:=AlignmentH.Left, fieldHeading:="Default" & vbCrLf & "Filing Method", fieldWidth:=90)
            ' "{0:n0}" shows whole numbers with group separators and no decimals, e.g. 1234
            ' becomes "1,234" in a culture that groups with commas.
            section.AddColumn(DAL.Silos.ProjectType.Fields.DEFAULTDUEDAY, ColumnType._Integer, justification:=AlignmentH.Right, fieldHeading:="Default" & vbCrLf & "Due Day", fieldWidth:=60, fieldFormat:="{0:n0}")
            section.AddColumn(DAL.Silos.ProjectType.Fields.DEFAULTDUEMONTHNAME, ColumnType._String, justification:=AlignmentH.Left, fieldHeading:="Default" & vbCrLf & "Due Month", fieldWidth:=90)
            section.AddColumn(DAL.Silos.ProjectType.Fields.DEFAULTDUEYEAROFFSET, ColumnType._Integer, justification:=AlignmentH.Right, fieldHeading:="Default Due" & vbCrLf & "Year Offset", fieldWidth:=90, fieldFormat:="{0:n0}")
            section.AddColumn(DAL.Silos.ProjectType.Fields.ISMULTIYEAR, ColumnType._YesNo, justification:=AlignmentH.Center, fieldHeading:="May Be" & vbCrLf & "Multi Year?", fieldWidth:=60)
            section.AddColumn(DAL.Silos.ProjectType.Fields.HASPARENTPROJECT, ColumnType._YesNo, justification:=AlignmentH.Center, fieldHeading:="Requires" & vbCrLf & "Parent Project?", fieldWidth:=60)
            ' The ten column widths add up to 1030.
            section.AddColumn(DAL.Silos.ProjectType.Fields.ISACTIVE, ColumnType._YesNo, justification:=AlignmentH.Center, fieldHeading:="Active?", fieldWidth:=60)

            _report.AddSection(section, SpacerType.LineSpacer)
        End Sub

    End Class

End Namespace
