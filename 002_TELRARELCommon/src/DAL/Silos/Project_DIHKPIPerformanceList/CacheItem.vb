' Holds one set of filter values for the DIHKPI performance list and derives filtered copies of a
' table that has already been fetched. The constructor stores the filters. SQLParameters turns
' them into eight stored-procedure input parameters, and LinqParameters repeats that list.
' ApplyLinq builds a new CacheItem that keeps this item's date range and cache metadata but takes
' new filter values, then filters MasterData rows in memory. The base framework CacheItem supplies
' MasterData, CacheItemID, expiry and procedure details, and MasterData must be loaded before
' ApplyLinq is called.
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.Project_DIHKPIPerformanceList
''' <summary>
''' Extends the framework CacheItem with the filter values that identify one query of this list.
''' </summary>
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Properties"
    Public Property DateFrom() As Date?
    Public Property DateTo() As Date?
    Public Property OfficeID() As Integer?
    Public Property WorkflowTypeID() As Integer?
    Public Property ProjectComplexityID() As Integer?
    ''' <summary>
    ''' Non-nullable, so False cannot mean "unset"; ApplyLinq treats False as no filter, not as "has
    ''' a parent project".
    ''' </summary>
    Public Property HasNoParentProject() As Boolean
    Public Property InHouseKPIReportStatusID() As Integer?
    Public Property OfficeID_ServiceLineID() As Integer?
#End Region

#Region "SQL Properties"
    ''' <summary>
    ''' Builds a new list on each read, one input parameter per filter property, named after it and
    ''' in a fixed order; unset nullable filters are handed to ParameterHelper as Nothing.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom))
            params.Add(ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo))
            params.Add(ParameterHelper.CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.Input, OfficeID))
            params.Add(ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, WorkflowTypeID))
            params.Add(ParameterHelper.CreateParameter("ProjectComplexityID", SqlDbType.Int, ParameterDirection.Input, ProjectComplexityID))
            params.Add(ParameterHelper.CreateParameter("HasNoParentProject", SqlDbType.Bit, ParameterDirection.Input, HasNoParentProject))
            params.Add(ParameterHelper.CreateParameter("InHouseKPIReportStatusID", SqlDbType.Int, ParameterDirection.Input, InHouseKPIReportStatusID))
            params.Add(ParameterHelper.CreateParameter("OfficeID_ServiceLineID", SqlDbType.Int, ParameterDirection.Input, OfficeID_ServiceLineID))
            Return params
        End Get
    End Property

    ''' <summary>
    ''' Creates a list of SQL parameters suitable for running a LINQ filter on a cached item.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            ' Copies all eight base parameters, so ApplyLinq always sees a count of eight here.
            Dim params As New List(Of SqlParameter)
            ' We first must include all base SQL Parameters.
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Stores every filter as given, with no checks; DateFrom after DateTo is accepted.
    ''' </summary>
    Public Sub New(DateFrom As Date?, DateTo As Date?, OfficeID As Integer?, WorkflowTypeID As Integer?, ProjectComplexityID As Integer?, HasNoParentProject As Boolean, InHouseKPIReportStatusID As Integer?, OfficeID_ServiceLineID As Integer?)
        Me.DateFrom = DateFrom
        Me.DateTo = DateTo
        Me.OfficeID = OfficeID
        Me.WorkflowTypeID = WorkflowTypeID
        Me.ProjectComplexityID = ProjectComplexityID
        Me.HasNoParentProject = HasNoParentProject
        Me.InHouseKPIReportStatusID = InHouseKPIReportStatusID
        Me.OfficeID_ServiceLineID = OfficeID_ServiceLineID
    End Sub
#End Region

    ''' <summary>
    ''' DateFrom and DateTo are not arguments because they are taken from Me, the range the cached
    ''' table was fetched for; the other six filters are applied in memory, and Me is only read.
    ''' </summary>
    Public Function ApplyLinq(OfficeID As Integer?, WorkflowTypeID As Integer?, ProjectComplexityID As Integer?, HasNoParentProject As Boolean, InHouseKPIReportStatusID As Integer?, OfficeID_ServiceLineID As Integer?) As CacheItem
        '
        ' Dev Note - If you add parameters to this class, be sure to refresh this function to include the new 
        ' parameters, otherwise they will not be taken into account when returning the LINQ results to the caller.
        '
        Dim item As New CacheItem(Me.DateFrom, Me.DateTo, _
            OfficeID, WorkflowTypeID, ProjectComplexityID, HasNoParentProject, InHouseKPIReportStatusID, OfficeID_ServiceLineID)
        '
        item.CacheItemID = Me.CacheItemID
        ' Copying the ID, expiry and procedure details ties the derived item to the same cache
        ' entry it came from.
        item.CacheExpiryMins = Me.CacheExpiryMins
        item.ExpiryDateTime = Me.ExpiryDateTime
        item.ProcName = Me.ProcName
        item.RootName = Me.RootName
        item.RootDisplayName = Me.RootDisplayName
        item.IsMaxRows = Me.IsMaxRows
        '
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim results As IEnumerable(Of DataRow)
            '
            ' Create new LINQ filter data.
            Try
                ' Each clause passes every row when its filter is Nothing (or False for
                ' HasNoParentProject), otherwise it compares the column: OfficeID = 5 keeps only
                ' rows whose OFFICEID is 5, and HasNoParentProject = True keeps only rows whose
                ' HASNOPARENTPROJECT is True. Field(Of Boolean) throws on a DBNull value.
                results = From row In MasterData _
                    Where ((OfficeID Is Nothing) OrElse ((Not OfficeID Is Nothing) AndAlso (row.Field(Of Integer?)(Fields.OFFICEID) = OfficeID.Value))) _
                    AndAlso ((WorkflowTypeID Is Nothing) OrElse ((Not WorkflowTypeID Is Nothing) AndAlso (row.Field(Of Integer?)(Fields.WORKFLOWTYPEID) = WorkflowTypeID.Value))) _
                    AndAlso ((ProjectComplexityID Is Nothing) OrElse ((Not ProjectComplexityID Is Nothing) AndAlso (row.Field(Of Integer?)(Fields.PROJECTCOMPLEXITYID) = ProjectComplexityID.Value))) _
                    AndAlso ((HasNoParentProject = False) OrElse ((HasNoParentProject = True) AndAlso (row.Field(Of Boolean)(Fields.HASNOPARENTPROJECT) = HasNoParentProject))) _
                    AndAlso ((InHouseKPIReportStatusID Is Nothing) OrElse ((Not InHouseKPIReportStatusID Is Nothing) AndAlso (row.Field(Of Integer?)(Fields.INHOUSEKPIREPORTSTATUSID) = InHouseKPIReportStatusID.Value))) _
                    AndAlso ((OfficeID_ServiceLineID Is Nothing) OrElse ((Not OfficeID_ServiceLineID Is Nothing) AndAlso (row.Field(Of Integer?)(Fields.OFFICEID_SERVICELINEID) = OfficeID_ServiceLineID.Value))) _
                    Select row
                ' ToList runs the deferred query inside the Try, so column or cast errors are
                ' raised and wrapped here rather than later at CopyToDataTable.
                results = results.ToList()
            Catch ex As Exception
                ' Keeps the original error as InnerException.
                Throw New Exception("Linq filtering exception for Project_DIHKPIPerformanceList", ex)
            End Try
            '
            If Not results Is Nothing AndAlso results.Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, which is why the count is checked
                ' first; for no matches, Clone gives the same columns with zero rows.
                item.MasterData = results.CopyToDataTable
            Else
                '
                ' empty set
                item.MasterData = MasterData.Clone
            End If
        Else
            ' No parameters to apply - simply duplicate data table.
            item.MasterData = MasterData.Copy
        End If
        '
        Return item
        '
    End Function
End Class
End Namespace
