' Builds a report that lists workflow actions in a grid. The constructor loads the filtered
' workflow action data once and throws if the load did not succeed, so a constructed instance
' always holds data. GenerateReport then creates an A4 landscape report over that data and calls
' WorkflowActionGrid. WorkflowActionGrid depends on the report field that GenerateReport has just
' set. Each GenerateReport call replaces the previous report object.
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections

Namespace Reports.WorkflowAction.Excel
Public Class Report
    Implements IReport

    ''' <summary>
    ''' Set only by GenerateReport, so WorkflowActionGrid must not run before it.
    ''' </summary>
    Private _report As RalnoRoReport
    Private ReadOnly _workflowTypeID As Integer?
    Private ReadOnly _workflowStatusID As Integer?
    Private ReadOnly _isNotUniversal As Boolean
    Private ReadOnly _isActive As Boolean
    Public ReadOnly Property DocumentFileName() As String = "Workflow Actions Report" Implements IReport.DocumentFileName

    Private ReadOnly _workflowActionCacheItem As DAL.Framework.CacheItem

    Public Sub New(WorkflowTypeID As Integer?, WorkflowStatusID As Integer?, IsNotUniversal As Boolean, IsActive As Boolean)

        _workflowTypeID = WorkflowTypeID
        _workflowStatusID = WorkflowStatusID
        _isNotUniversal = IsNotUniversal
        _isActive = IsActive

        ' The helper takes the status ID before the type ID and the active flag before the
        ' universal flag, which is the reverse of the constructor's parameter order.
        _workflowActionCacheItem = Helpers.RENNONOR.DataLayer.WorkflowAction.Get(_workflowStatusID, _workflowTypeID, _isActive, _isNotUniversal)
        If Not _workflowActionCacheItem.Success Then
            Throw New Structures.CacheItemException(_workflowActionCacheItem, False, False)
        End If

    End Sub

    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

        _report = New RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _workflowActionCacheItem.Data)

        WorkflowActionGrid()

        Return _report

    End Function

    Private Sub WorkflowActionGrid()

        ' Reuses the report's page type and the same cached data that was handed to the report.
        Dim grid = New GridSection(_report.PageType, _workflowActionCacheItem.Data, RalnoRo.Reporting.Constants.AbstractBorderType.All, False, 8)
        ' The seven column widths add up to 980: 150, 400, 125, 125 and three of 60.
        grid.AddColumn(DAL.Silos.WorkflowAction.Fields.WORKFLOWSTATUSNAME, RalnoRo.Reporting.Constants.ColumnType.Text, , , "Workflow Status", , , 150)
        grid.AddColumn(DAL.Silos.WorkflowAction.Fields.WORKFLOWACTIONNAME, RalnoRo.Reporting.Constants.ColumnType.Text, , , "Workflow Action Name", , , 400)
        grid.AddColumn(DAL.Silos.WorkflowAction.Fields.ASSIGNTOWORKFLOWSTATUSNAME, RalnoRo.Reporting.Constants.ColumnType.Text, , , "New Status", , , 125)
        grid.AddColumn(DAL.Silos.WorkflowAction.Fields.ASSIGNTOTEAMROLENAME, RalnoRo.Reporting.Constants.ColumnType.Text, , , "New Team Role", , , 125)
        ' CrLf splits the header over two lines within the 60-wide column.
        grid.AddColumn(DAL.Silos.WorkflowAction.Fields.ISREVIEWERQUALITYREQ, RalnoRo.Reporting.Constants.ColumnType.YesNo, , 1, "Reviewer" & ControlChars.CrLf & "Assessment Req?", , , 60)
        grid.AddColumn(DAL.Silos.WorkflowAction.Fields.ISSIGNERQUALITYREQ, RalnoRo.Reporting.Constants.ColumnType.YesNo, , 1, "Signer" & ControlChars.CrLf & "Assessment Req?", , , 60)
        grid.AddColumn(DAL.Silos.WorkflowAction.Fields.ISACTIVE, RalnoRo.Reporting.Constants.ColumnType.YesNo, , 1, "Active?", , , 60)

        ' The grid is the report's only section.
        _report.AddSection(grid, RalnoRo.Reporting.Constants.SpacerType.Small)

    End Sub

End Class
End Namespace
