' Builds a landscape A4 report listing projects that match a set of filter values, laid out as one
' grid with a fixed set of columns. The constructor stores the filters and fetches the matching
' project list straight away, throwing if the lookup does not succeed. GenerateReport then wraps
' that fetched data in a new report and calls Project_ListGrid, which reads the new report's page
' type to build the grid. Because of this, the data must be fetched before the report exists, and
' the report must exist before the grid is built. The whole class compiles only when
' NO_TELRAREL_REPORTING is not defined.
#If Not NO_TELRAREL_REPORTING Then
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.Helpers


Namespace Reports.Project.Excel
Public Class Report
    Implements IReport


    ''' <summary>
    ''' Holds the report being built. It stays Nothing until GenerateReport runs, and each call to
    ''' GenerateReport replaces it with a fresh instance.
    ''' </summary>
    Private _report As RalnoRoReport

    ''' <summary>
    ''' These filter values are passed unchanged to the project list lookup. _hasNoParentProject is
    ''' the only one that is not nullable.
    ''' </summary>
    Private ReadOnly _taxContactUID As Integer?
    Private ReadOnly _adminUID As Integer?
    Private ReadOnly _clientID As Integer?
    Private ReadOnly _filterWorkflowStatusID As Integer?
    Private ReadOnly _filterTaxYear As Integer?
    Private ReadOnly _taxAuthorityID As Integer?
    Private ReadOnly _projectTypeID As Integer?
    Private ReadOnly _hasNoParentProject As Boolean
    Private ReadOnly _officeID As Integer?
    Private ReadOnly _projectComplexityID As Integer?
    Private ReadOnly _assignedToUID As Integer?
    Private ReadOnly _teamMemberUID As Integer?
    Private ReadOnly _projectStatusID As Integer?
    Private ReadOnly _completedDateFrom As Date?
    Private ReadOnly _completedDateTo As Date?

    ''' <summary>
    ''' Filled once in the constructor. Its Data is the single source for both the report and its
    ''' grid, so every call to GenerateReport reuses the same fetched rows.
    ''' </summary>
    Private ReadOnly _project_ListCacheItem As DAL.Framework.CacheItem

    ''' <summary>
    ''' The auto-property initialiser fixes the name for every instance, and the constructor never
    ''' changes it.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String = "Projects Report" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

    ''' <summary>
    ''' The lookup runs here rather than in GenerateReport, so a failed lookup stops construction
    ''' before any report can be built.
    ''' </summary>
    Public Sub New(TaxContactUID As Integer?, AdminUID As Integer?, ClientID As Integer?, FilterWorkflowStatusID As Integer?, FilterTaxYear As Integer?, TaxAuthorityID As Integer?, ProjectTypeID As Integer?, HasNoParentProject As Boolean, OfficeID As Integer?, ProjectComplexityID As Integer?, AssignedToUID As Integer?, TeamMemberUID As Integer?, ProjectStatusID As Integer?, CompletedDateFrom As Date?, CompletedDateTo As Date?)

        _taxContactUID = TaxContactUID
        _adminUID = AdminUID
        _clientID = ClientID
        _filterWorkflowStatusID = FilterWorkflowStatusID
        _filterTaxYear = FilterTaxYear
        _taxAuthorityID = TaxAuthorityID
        _projectTypeID = ProjectTypeID
        _hasNoParentProject = HasNoParentProject
        _officeID = OfficeID
        _projectComplexityID = ProjectComplexityID
        _assignedToUID = AssignedToUID
        _teamMemberUID = TeamMemberUID
        _projectStatusID = ProjectStatusID
        _completedDateFrom = CompletedDateFrom
        _completedDateTo = CompletedDateTo


        ' The arguments follow the lookup's positional order (assigned user, client, tax year, and
        ' so on), not the constructor's order. A new filter must be inserted in the position that
        ' Get expects.
        _project_ListCacheItem = Helpers.RENNONOR.DataLayer.Project_List.Get(_assignedToUID, _clientID, _filterTaxYear, _officeID, _projectComplexityID, _projectTypeID, _taxAuthorityID, _adminUID, _taxContactUID, _filterWorkflowStatusID, _projectStatusID, _hasNoParentProject, _teamMemberUID, _completedDateFrom, _completedDateTo)
        ' On failure the cache item itself goes into the exception, so the caller can inspect what
        ' went wrong with the lookup.
        If Not _project_ListCacheItem.Success Then Throw New Structures.CacheItemException(_project_ListCacheItem, False, False)

    End Sub


    ''' <summary>
    ''' Project_ListGrid reads _report.PageType, so the report must be assigned before the grid is
    ''' built.
    ''' </summary>
    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
        _report = New RalnoRoReport(PageTypes.A4_Landscape, _project_ListCacheItem.Data)

        Project_ListGrid()

        Return _report
    End Function

    Private Sub Project_ListGrid()
        ' The grid takes its page type from the report, which keeps the grid layout matched to the
        ' landscape A4 page. It is bound to the same data as the report.
        Dim gridsection = New GridSection(_report.PageType, _project_ListCacheItem.Data, AbstractBorderType.None, False)
        ' Columns appear in the order they are added. The number after Nothing sets each column's
        ' width.
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.CLIENTREF, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Client ID", "", Nothing, 60)
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.CLIENTNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Client", "", Nothing, 150)
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.CLIENTEMAILADDRESS, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Client Email Address", "", Nothing, 200)
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.OFFICENAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Office", "", Nothing, 90)

        ' vbCrLf splits a header across two lines, so narrow columns can still show longer
        ' captions.
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.ASSIGNEDTOWORKFLOWSTATUSNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Current" & vbCrLf & "Status", "", Nothing, 150)
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.ASSIGNEDTOUSERDISPLAYNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "File Holder", "", Nothing, 150)

        gridsection.AddColumn(DAL.Silos.Project_List.Fields.TAXYEARTEXT, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Tax" & vbCrLf & "Year", "", Nothing, 90)
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.TAXAUTHORITYNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Tax" & vbCrLf & "Authority", "", Nothing, 90)

        gridsection.AddColumn(DAL.Silos.Project_List.Fields.PROJECTTYPECODE, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Project" & vbCrLf & "Type", "", Nothing, 60)
        ' "{0:n0}" groups thousands and drops decimals. For example, 1234 renders as "1,234" under
        ' a culture that uses commas as the group separator.
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.CHILDPROJECTCOUNT, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "No of Child" & vbCrLf & "Projects", "", Nothing, 60, , , "{0:n0}")
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.PROJECTNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Project" & vbCrLf & "Name", "", Nothing, 150)
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.PARENTPROJECTFULLNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Parent" & vbCrLf & "Project", "", Nothing, 150)

        gridsection.AddColumn(DAL.Silos.Project_List.Fields.FORMQTY, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Form" & vbCrLf & "Qty", "", Nothing, 60, , , "{0:n0}")
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.PROJECTCOMPLEXITYNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Complexity", "", Nothing, 90)
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.ISURGENT, ColumnType.Boolean, ColumnSummaryType.None, AlignmentH.Centre, "Urgent?", "", Nothing, 60)

        ' Both date columns are declared as Text but carry the "dd MMM yyyy" format, which renders
        ' a day number, an abbreviated month name and a four-digit year.
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.COMPOSITEDUEDATE, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Centre, "Due Date", "", Nothing, 90, , , "{0:dd MMM yyyy}")
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.COMPLETEDDATE, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Centre, "Completed" & vbCrLf & "Date", "", Nothing, 90, , , "{0:dd MMM yyyy}")
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.ADMINUSERDISPLAYNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Admin", "", Nothing, 150)
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.TAXCONTACTUSERDISPLAYNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Tax Contact" & vbCrLf & "/ Coordinator", "", Nothing, 150)

        gridsection.AddColumn(DAL.Silos.Project_List.Fields.FRONTLOADERUSERDISPLAYNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Frontloader", "", Nothing, 150)

        gridsection.AddColumn(DAL.Silos.Project_List.Fields.PREPARERUSERDISPLAYNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Preparer", "", Nothing, 150)
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.REVIEWERUSERDISPLAYNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Reviewer", "", Nothing, 150)
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.SIGNERUSERDISPLAYNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Signer", "", Nothing, 150)
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.SALESPERSONUSERDISPLAYNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Salesperson", "", Nothing, 150)

        gridsection.AddColumn(DAL.Silos.Project_List.Fields.WORKFLOWTYPENAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Workflow" & vbCrLf & "Type", "", Nothing, 90)

        ' "{0:###,0.###}" groups thousands and shows up to three decimals, dropping trailing
        ' zeros. For example, 1234.5 gives "1,234.5" and 2 gives "2". Unlike the numeric columns
        ' above, this column and the next numeric one are left-aligned.
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.INHOUSEDAYS, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Left, "DIH", "", Nothing, 60, , , "{0:###,0.###}")
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.INHOUSEKPISTATUSNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "In House" & vbCrLf & "KPI Status", "", Nothing, 90)

        gridsection.AddColumn(DAL.Silos.Project_List.Fields.TEAMROLEDAYS, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Left, "DIR", "", Nothing, 60, , , "{0:###,0.###}")
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.ROLEKPISTATUSNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Role" & vbCrLf & "KPI Status", "", Nothing, 90)

        ' The "KPI Status" header is bound to the project status field, separate from the in-house
        ' and role KPI columns above it.
        gridsection.AddColumn(DAL.Silos.Project_List.Fields.PROJECTSTATUSNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "KPI Status", "", Nothing, 90)


        ' The section is added only after every column is configured, so the finished grid is what
        ' goes into the report.
        _report.AddSection(gridsection)

    End Sub


End Class
End Namespace
#End If
