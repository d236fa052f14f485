Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Project_DIRKPIPerformanceByTeamMemberSummaryList
''' <summary>
''' Cache entry for Project_DIRKPIPerformanceByTeamMemberSummaryList. Its values drive both the stored procedure parameters and the
''' in-memory filter.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' ID1 and ID2 are the only values sent to the stored procedure, as DateFrom and DateTo.
    ''' ApplyLinq never filters on them, so a cached item can answer only a request with the same
    ''' two dates.
    ''' </summary>
    Public Property ID1 As Date?
    Public Property ID2 As Date?
    ''' <summary>
    ''' For each Integer? filter, Nothing means no filtering. A value keeps only the rows whose
    ''' column equals it.
    ''' </summary>
    Public Property TeamRoleID As Integer?
    ''' <summary>
    ''' False applies no filter. True keeps only rows whose HASNOPARENTPROJECT column is True.
    ''' </summary>
    Public Property HasNoParentProject As Boolean
    Public Property OfficeID As Integer?
    Public Property WorkflowTypeID As Integer?
    Public Property JobTitleGroupID As Integer?
    Public Property TeamMemberUID As Integer?
    Public Property ParentUserGroupID As Integer?
    ''' <summary>
    ''' Works like HasNoParentProject: True keeps only rows whose ISTEAMMEMBERACTIVE column is True.
    ''' </summary>
    Public Property IsTeamMemberActive As Boolean

    ''' <summary>
    ''' A new list is built on every read. A SqlParameter can belong to only one command's parameter
    ''' collection at a time.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Only the two dates become procedure parameters. Every other value is applied in
            ' memory by ApplyLinq.
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, ID1),
                ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, ID2)}
        End Get
    End Property

    ''' <summary>
    ''' Holds the same two date parameters as SQLParameters, in a separate list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim paramList As New List(Of SqlParameter)
            paramList.AddRange(SQLParameters)
            Return paramList
        End Get
    End Property

    ''' <summary>
    ''' Leaves every filter Nothing or False, so no filtering applies.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ID1 As Date?, ID2 As Date?, TeamRoleID As Integer?, HasNoParentProject As Boolean, OfficeID As Integer?, WorkflowTypeID As Integer?, JobTitleGroupID As Integer?, TeamMemberUID As Integer?, ParentUserGroupID As Integer?, IsTeamMemberActive As Boolean)
        Me.ID1 = ID1
        Me.ID2 = ID2
        Me.TeamRoleID = TeamRoleID
        Me.HasNoParentProject = HasNoParentProject
        Me.OfficeID = OfficeID
        Me.WorkflowTypeID = WorkflowTypeID
        Me.JobTitleGroupID = JobTitleGroupID
        Me.TeamMemberUID = TeamMemberUID
        Me.ParentUserGroupID = ParentUserGroupID
        Me.IsTeamMemberActive = IsTeamMemberActive
    End Sub

    ''' <summary>
    ''' Copies this item's metadata but takes the caller's filter values and builds a separate
    ''' table.
    ''' </summary>
    Public Function ApplyLinq(ID1 As Date?, ID2 As Date?, TeamRoleID As Integer?, HasNoParentProject As Boolean, OfficeID As Integer?, WorkflowTypeID As Integer?, JobTitleGroupID As Integer?, TeamMemberUID As Integer?, ParentUserGroupID As Integer?, IsTeamMemberActive As Boolean) As CacheItem

        ' The cached values are passed here and then overwritten below. The new item therefore
        ' ends up with the caller's filters and this item's metadata.
        Dim result As New CacheItem(Me.ID1, Me.ID2, Me.TeamRoleID, Me.HasNoParentProject, Me.OfficeID, Me.WorkflowTypeID, Me.JobTitleGroupID, Me.TeamMemberUID, Me.ParentUserGroupID, Me.IsTeamMemberActive)
        result.ID1 = ID1
        result.ID2 = ID2
        result.TeamRoleID = TeamRoleID
        result.HasNoParentProject = HasNoParentProject
        result.OfficeID = OfficeID
        result.WorkflowTypeID = WorkflowTypeID
        result.JobTitleGroupID = JobTitleGroupID
        result.TeamMemberUID = TeamMemberUID
        result.ParentUserGroupID = ParentUserGroupID
        result.IsTeamMemberActive = IsTeamMemberActive
        ' Copying the ID and expiry lets the returned item be traced back to the cache entry it
        ' came from.
        result.CacheItemID = CacheItemID
        result.CacheExpiryMins = CacheExpiryMins
        result.ExpiryDateTime = ExpiryDateTime
        result.ProcName = ProcName
        result.RootName = RootName
        result.RootDisplayName = RootDisplayName
        result.IsMaxRows = IsMaxRows
        If LinqParameters IsNot Nothing AndAlso (LinqParameters.Count > 0) Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' Filters combine with AndAlso. For example, TeamRoleID 3 with OfficeID Nothing
                ' keeps rows with TEAMROLEID 3 from any office.
                rows = From row In MasterData
                      Where (If(result.TeamRoleID Is Nothing, True, row.Field(Of Integer?)(Fields.TEAMROLEID) = result.TeamRoleID)) AndAlso (If(result.HasNoParentProject, row.Field(Of Boolean?)(Fields.HASNOPARENTPROJECT) = True, True)) AndAlso (If(result.OfficeID Is Nothing, True, row.Field(Of Integer?)(Fields.OFFICEID) = result.OfficeID)) AndAlso (If(result.WorkflowTypeID Is Nothing, True, row.Field(Of Integer?)(Fields.WORKFLOWTYPEID) = result.WorkflowTypeID)) AndAlso (If(result.JobTitleGroupID Is Nothing, True, row.Field(Of Integer?)(Fields.JOBTITLEGROUPID) = result.JobTitleGroupID)) AndAlso (If(result.TeamMemberUID Is Nothing, True, row.Field(Of Integer?)(Fields.TEAMMEMBERUID) = result.TeamMemberUID)) AndAlso (If(result.ParentUserGroupID Is Nothing, True, row.Field(Of Integer?)(Fields.PARENTUSERGROUPID) = result.ParentUserGroupID)) AndAlso (If(result.IsTeamMemberActive, row.Field(Of Boolean?)(Fields.ISTEAMMEMBERACTIVE) = True, True))
                      Select row
            Catch ex As Exception
                ' The original error is kept as the inner exception. The message names this silo.
                Throw New Exception("Linq filtering exception for Project_DIRKPIPerformanceByTeamMemberSummaryList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so no match yields an empty table with
            ' the same columns.
            If (Not rows Is Nothing) AndAlso rows.Count > 0 Then
                ' The matching rows are copied into a new table, so the cached MasterData keeps
                ' all of its rows.
                result.MasterData = rows.CopyToDataTable
            Else
                ' Clone copies the columns without rows. Callers therefore get the same schema
                ' even when no row matches.
                result.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates both the schema and the rows, so changes made by the caller never
            ' reach the cached table.
            result.MasterData = MasterData.Copy
        End If

        ' The returned item never shares its table with the cache entry it was built from.
        Return result

    End Function

End Class
End Namespace
