' Builds a landscape A4 to-do listing of projects for the RalnoRo reporting interface from one
' cached data set. The constructor stores six nullable filters, fetches the matching project rows
' through the data-layer helper, and throws if that fetch failed. A constructed instance therefore
' always holds a successful cache item. GenerateReport wraps the data in a new report and calls
' Project_FileholderListGrid, which adds one grid of fourteen columns bound to the same rows. The
' report is kept in a field so the grid builder can read its page type and add its section to it.
Namespace Reports.ToDoList.Excel
    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

#Region " Class-Level Declarations "

        ''' <summary>
        ''' Stays Nothing until GenerateReport runs, and each call replaces it with a fresh report.
        ''' </summary>
        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

        Private ReadOnly _assignedToUID As Nullable(Of Integer)
        Private ReadOnly _clientID As Nullable(Of Integer)
        Private ReadOnly _filterWorkflowStatusID As Nullable(Of Integer)
        Private ReadOnly _taxAuthorityID As Nullable(Of Integer)
        Private ReadOnly _projectTypeID As Nullable(Of Integer)
        Private ReadOnly _projectStatusID As Nullable(Of Integer)

        ''' <summary>
        ''' Filled once in the constructor and shared by the report and the grid, so both bind to
        ''' the same rows.
        ''' </summary>
        Private ReadOnly _project_FileholderListCacheItem As DAL.Framework.CacheItem

        ''' <summary>
        ''' Assigned only here, so every instance returns this fixed name through DocumentFileName.
        ''' </summary>
        Private _DocumentFileName As String = "To Do List Report"

#End Region ' Class-Level Declarations

#Region " Properties "

        Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName
            Get
                Return _DocumentFileName
            End Get
        End Property

#End Region ' Properties

#Region " Constructors and Disposers "

        Public Sub New(ByVal AssignedToUID As Nullable(Of Integer), ByVal ClientID As Nullable(Of Integer), ByVal FilterWorkflowStatusID As Nullable(Of Integer), ByVal TaxAuthorityID As Nullable(Of Integer), ByVal ProjectTypeID As Nullable(Of Integer), ByVal ProjectStatusID As Nullable(Of Integer))
            ' Set our member variables
            _assignedToUID = AssignedToUID
            _clientID = ClientID
            _filterWorkflowStatusID = FilterWorkflowStatusID
            _taxAuthorityID = TaxAuthorityID
            _projectTypeID = ProjectTypeID
            _projectStatusID = ProjectStatusID

            ' The helper's argument order differs from the constructor's: project status comes
            ' before project type, and tax authority comes last. These positions must stay matched
            ' to the helper's signature. Null filters pass through unchanged.
            _project_FileholderListCacheItem = Helpers.RENNONOR.DataLayer.Project_FileholderList.Get(_assignedToUID, _clientID, _filterWorkflowStatusID, _projectStatusID, _projectTypeID, _taxAuthorityID)
            ' Throwing here means GenerateReport can rely on the data being present.
            If Not _project_FileholderListCacheItem.Success Then
                Throw New TELRAREL.Common.Structures.CacheItemException(_project_FileholderListCacheItem, False, False)
            End If

        End Sub

        Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
            ' Create our report and bind it to our data.
            _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _project_FileholderListCacheItem.Data)
            ' Must run after _report is assigned, because the grid reads its page type and adds
            ' itself to it.
            Project_FileholderListGrid()
            Return _report

        End Function

#End Region ' Constructors and Disposers
#Region " Private Sub/Functions "

        Private Sub Project_FileholderListGrid()

            ' Row totals are off. "Total" labels the grid's summary row.
            Dim gridSection As New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _project_FileholderListCacheItem.Data, RalnoRo.Reporting.Constants.AbstractBorderType.HorizontalLinesOnlyWithHeadersAndFooters, False, 8, showRowTotals:=False, summaryRowLabel:="Total")

            ' Columns are registered in the order of these calls, and a vbCrLf in a header splits
            ' it onto two lines.
            gridSection.AddColumn(DAL.Silos.Project_FileholderList.Fields.CLIENTREF, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="Client ID", width:=60)
            gridSection.AddColumn(DAL.Silos.Project_FileholderList.Fields.CLIENTNAME, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="Client", width:=150)
            gridSection.AddColumn(DAL.Silos.Project_FileholderList.Fields.OFFICENAME, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="Office", width:=90)
            gridSection.AddColumn(DAL.Silos.Project_FileholderList.Fields.ASSIGNEDTOWORKFLOWSTATUSNAME, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="Current" & vbCrLf & "Status", width:=150)
            gridSection.AddColumn(DAL.Silos.Project_FileholderList.Fields.TAXYEARTEXT, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="Tax" & vbCrLf & "Year", width:=90)
            gridSection.AddColumn(DAL.Silos.Project_FileholderList.Fields.PROJECTTYPECODE, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="Project" & vbCrLf & "Type", width:=60)
            gridSection.AddColumn(DAL.Silos.Project_FileholderList.Fields.PROJECTNAME, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="Project" & vbCrLf & "Name", width:=100)
            ' Right-aligned with no summary. The "n0" pattern adds group separators and drops
            ' decimals, so 1234 shows as "1,234" under a culture that groups with commas.
            gridSection.AddColumn(DAL.Silos.Project_FileholderList.Fields.CHILDPROJECTCOUNT, RalnoRo.Reporting.Constants.ColumnType.Decimal, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "Child" & vbCrLf & "Projects", "", Nothing, 60, Nothing, Nothing, "{0:n0}")
            gridSection.AddColumn(DAL.Silos.Project_FileholderList.Fields.FORMQTY, RalnoRo.Reporting.Constants.ColumnType.Decimal, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "Form" & vbCrLf & "Qty", "", Nothing, 60, Nothing, Nothing, "{0:n0}")
            gridSection.AddColumn(DAL.Silos.Project_FileholderList.Fields.PROJECTCOMPLEXITYNAME, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="Complexity", width:=90)
            ' The boolean flag is centred; no summary type is passed, unlike the positional
            ' columns.
            gridSection.AddColumn(DAL.Silos.Project_FileholderList.Fields.ISURGENT, RalnoRo.Reporting.Constants.ColumnType.Boolean, alignment:=RalnoRo.Reporting.Constants.AlignmentH.Center, headerText:="Urgent?", width:=60)
            ' Bound as a text column but given a date pattern: a two-digit day, the abbreviated
            ' month name and a four-digit year, centred and with no summary.
            gridSection.AddColumn(DAL.Silos.Project_FileholderList.Fields.COMPOSITEDUEDATE, RalnoRo.Reporting.Constants.ColumnType.Text, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Center, "Due Date", "", Nothing, 90, Nothing, Nothing, "{0:dd MMM yyyy}")
            ' The pattern keeps up to three decimals and drops trailing zeros, so 2.5 shows as
            ' "2.5", 3 as "3" and 1234.5678 as "1,234.568".
            gridSection.AddColumn(DAL.Silos.Project_FileholderList.Fields.TEAMROLEDAYS, RalnoRo.Reporting.Constants.ColumnType.Decimal, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Right, "DIR", "", Nothing, 90, Nothing, Nothing, "{0:###,0.###}")
            gridSection.AddColumn(DAL.Silos.Project_FileholderList.Fields.PROJECTSTATUSNAME, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="KPI Status", width:=90)

            ' The grid is the only section added to the report.
            _report.AddSection(gridSection, RalnoRo.Reporting.Constants.SpacerType.Small)

        End Sub

#End Region ' Private Sub/Functions
    End Class
End Namespace
