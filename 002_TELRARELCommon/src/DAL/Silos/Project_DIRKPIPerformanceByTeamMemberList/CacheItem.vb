' Holds the filter values for one cached report query, hands them out as SQL parameters, and
' builds filtered copies of the cached rows in memory. A caller fills the filters through the
' constructor or the properties, and SQLParameters supplies them as input parameters. ApplyLinq
' then makes a new item that keeps this item's date range and cache settings, takes new values for
' the other nine filters, and keeps only the MasterData rows that match them. Every path in
' ApplyLinq gives the copy its own DataTable, so filtering never removes rows from this item's
' MasterData.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.Project_DIRKPIPerformanceByTeamMemberList


Public Class CacheItem
    Inherits Framework.CacheItem
#Region "SQL Input Parameters"
    ''' <summary>
    ''' In ApplyLinq a nullable filter left as Nothing matches every row, and a filter with a value
    ''' keeps only rows whose column equals it.
    ''' </summary>
    Public Property DateFrom As Date?
    Public Property DateTo As Date?
    Public Property TeamRoleID As Integer?
    ''' <summary>
    ''' ApplyLinq reads False as "no filter" for this Boolean and for IsTeamMemberActive, so only
    ''' True narrows the rows.
    ''' </summary>
    Public Property HasNoParentProject As Boolean
    Public Property OfficeID As Integer?
    Public Property WorkflowTypeID As Integer?
    Public Property JobTitleGroupID As Integer?
    Public Property RoleKPIReportStatusID As Integer?
    Public Property TeamMemberUID As Integer?
    Public Property ParentUserGroupID As Integer?
    Public Property IsTeamMemberActive As Boolean
#End Region

    ''' <summary>
    ''' Each read builds a new list of eleven input parameters, so changes a caller makes to the
    ''' list are not kept on this item.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From
            {
                 ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
                 ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
                 ParameterHelper.CreateParameter("TeamRoleID", SqlDbType.Int, ParameterDirection.Input, TeamRoleID),
                 ParameterHelper.CreateParameter("HasNoParentProject", SqlDbType.Bit, ParameterDirection.Input, HasNoParentProject),
                 ParameterHelper.CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.Input, OfficeID),
                 ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, WorkflowTypeID),
                 ParameterHelper.CreateParameter("JobTitleGroupID", SqlDbType.Int, ParameterDirection.Input, JobTitleGroupID),
                 ParameterHelper.CreateParameter("RoleKPIReportStatusID", SqlDbType.Int, ParameterDirection.Input, RoleKPIReportStatusID),
                 ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, TeamMemberUID),
                 ParameterHelper.CreateParameter("ParentUserGroupID", SqlDbType.Int, ParameterDirection.Input, ParentUserGroupID),
                 ParameterHelper.CreateParameter("IsTeamMemberActive", SqlDbType.Bit, ParameterDirection.Input, IsTeamMemberActive)
            }
        End Get
    End Property

    ''' <summary>
    ''' Returns a new list holding the same SqlParameter objects as a fresh SQLParameters call.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim lst As New List(Of SqlParameter)
            lst.AddRange(SQLParameters)
            Return lst
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(DateFrom As Date?, DateTo As Date?, TeamRoleID As Integer?, HasNoParentProject As Boolean, OfficeID As Integer?, WorkflowTypeID As Integer?, JobTitleGroupID As Integer?, RoleKPIReportStatusID As Integer?, TeamMemberUID As Integer?, ParentUserGroupID As Integer?, IsTeamMemberActive As Boolean)
        Me.DateFrom = DateFrom
        Me.DateTo = DateTo
        Me.TeamRoleID = TeamRoleID
        Me.HasNoParentProject = HasNoParentProject
        Me.OfficeID = OfficeID
        Me.WorkflowTypeID = WorkflowTypeID
        Me.JobTitleGroupID = JobTitleGroupID
        Me.RoleKPIReportStatusID = RoleKPIReportStatusID
        Me.TeamMemberUID = TeamMemberUID
        Me.ParentUserGroupID = ParentUserGroupID
        Me.IsTeamMemberActive = IsTeamMemberActive
    End Sub

    ''' <summary>
    ''' DateFrom and DateTo are not arguments and pass through unchanged, because no row condition
    ''' tests dates. For example, TeamRoleID = 3 with every other nullable argument Nothing and both
    ''' Booleans False keeps only rows whose TEAMROLEID is 3.
    ''' </summary>
    Public Function ApplyLinq(TeamRoleID As Integer?, HasNoParentProject As Boolean, OfficeID As Integer?, WorkflowTypeID As Integer?, JobTitleGroupID As Integer?, RoleKPIReportStatusID As Integer?, TeamMemberUID As Integer?, ParentUserGroupID As Integer?, IsTeamMemberActive As Boolean) As CacheItem
        ' The copy starts with this item's values, and the next lines overwrite the nine filters,
        ' so the argument values win.
        Dim cpy As New CacheItem(DateFrom, DateTo, Me.TeamRoleID, Me.HasNoParentProject, Me.OfficeID, Me.WorkflowTypeID, Me.JobTitleGroupID, Me.RoleKPIReportStatusID, Me.TeamMemberUID, Me.ParentUserGroupID, Me.IsTeamMemberActive)
        cpy.TeamRoleID = TeamRoleID
        cpy.HasNoParentProject = HasNoParentProject
        cpy.OfficeID = OfficeID
        cpy.WorkflowTypeID = WorkflowTypeID
        cpy.JobTitleGroupID = JobTitleGroupID
        cpy.RoleKPIReportStatusID = RoleKPIReportStatusID
        cpy.TeamMemberUID = TeamMemberUID
        cpy.ParentUserGroupID = ParentUserGroupID
        cpy.IsTeamMemberActive = IsTeamMemberActive
        ' The cache id, expiry, procedure and root names and IsMaxRows are copied across, so the
        ' filtered item carries the same cache settings as its source.
        cpy.CacheItemID = Me.CacheItemID
        cpy.CacheExpiryMins = Me.CacheExpiryMins
        cpy.ExpiryDateTime = Me.ExpiryDateTime
        cpy.ProcName = Me.ProcName
        cpy.RootName = Me.RootName
        cpy.RootDisplayName = Me.RootDisplayName
        cpy.IsMaxRows = Me.IsMaxRows

        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' A Nullable comparison with a DBNull column gives Nothing, which Where treats as
                ' false, so a set filter drops rows with a null in that column. Field(Of Boolean)
                ' throws on a DBNull value, and that error reaches the Catch below.
                rows = From row As DataRow In Me.MasterData
                        Where (cpy.TeamRoleID Is Nothing OrElse row.Field(Of Integer?)(Fields.TEAMROLEID) = cpy.TeamRoleID) AndAlso
                   (cpy.HasNoParentProject = False OrElse row.Field(Of Boolean)(Fields.HASNOPARENTPROJECT) = cpy.HasNoParentProject) AndAlso
                   (cpy.OfficeID Is Nothing OrElse row.Field(Of Integer?)(Fields.OFFICEID) = cpy.OfficeID) AndAlso
                   (cpy.WorkflowTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.WORKFLOWTYPEID) = cpy.WorkflowTypeID) AndAlso
                   (cpy.JobTitleGroupID Is Nothing OrElse row.Field(Of Integer?)(Fields.JOBTITLEGROUPID) = cpy.JobTitleGroupID) AndAlso
                   (cpy.RoleKPIReportStatusID Is Nothing OrElse row.Field(Of Integer?)(Fields.ROLEKPIREPORTSTATUSID) = cpy.RoleKPIReportStatusID) AndAlso
                   (cpy.TeamMemberUID Is Nothing OrElse row.Field(Of Integer?)(Fields.TEAMMEMBERUID) = cpy.TeamMemberUID) AndAlso
                   (cpy.ParentUserGroupID Is Nothing OrElse row.Field(Of Integer?)(Fields.PARENTUSERGROUPID) = cpy.ParentUserGroupID) AndAlso
                   (cpy.IsTeamMemberActive = False OrElse row.Field(Of Boolean)(Fields.ISTEAMMEMBERACTIVE) = cpy.IsTeamMemberActive)
                        Select row
                ' ToList runs the query here, inside the Try. A deferred query would instead fail
                ' later at rows.Count, outside the wrapping Catch.
                rows = rows.ToList()

            Catch ex As Exception
                Throw New Exception($"Linq filtering exception for Project_DIRKPIPerformanceByTeamMemberList", ex)
            End Try


            ' CopyToDataTable throws on an empty sequence, so when no rows match, Clone supplies
            ' the same columns with no rows.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                cpy.MasterData = rows.CopyToDataTable

            Else
                cpy.MasterData = Me.MasterData.Clone
            End If
        Else
            ' Copy duplicates both the schema and every row, so the result stays separate from
            ' this item's table.
            cpy.MasterData = Me.MasterData.Copy
        End If

        Return cpy
    End Function


End Class
End Namespace
