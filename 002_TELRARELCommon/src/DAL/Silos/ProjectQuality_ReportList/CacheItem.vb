' Holds one cached report-list result: the eight request parameters, the stored-procedure
' parameters built from them, and the row filter that lets one cached table answer narrower
' requests. API.Get creates an item for each request, fills MasterData from the procedure on a
' cache miss, and calls ApplyLinq on whichever item it uses. ApplyLinq returns a new item that
' carries over this item's metadata with a filtered copy of its rows, leaving the cached table
' unchanged.
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ProjectQuality_ReportList
Public Class CacheItem
    Inherits Framework.CacheItem

'params declare start
	Public Property JobTitleGroupID As Integer?
	Public Property ParentUserGroupID As Integer?
	Public Property TeamMemberUID As Integer?
	Public Property TeamRoleID As Integer?
	Public Property LocationID As Integer?
	Public Property CompletedByUID As Integer?
	''' <summary>
	''' The dates are sent to the procedure and compared exactly during cache lookup, but ApplyLinq
	''' never filters on them.
	''' </summary>
	Public Property DateFrom As Date?
	Public Property DateTo As Date?
'params declare end

Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
        ' The list is rebuilt from the current property values on every read.
        Dim result As New List(Of SqlParameter) From {
			ParameterHelper.CreateParameter("JobTitleGroupID", SqlDbType.Int, ParameterDirection.Input, JobTitleGroupID),
			ParameterHelper.CreateParameter("ParentUserGroupID", SqlDbType.Int, ParameterDirection.Input, ParentUserGroupID),
			ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, TeamMemberUID),
			ParameterHelper.CreateParameter("TeamRoleID", SqlDbType.Int, ParameterDirection.Input, TeamRoleID),
			ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
			ParameterHelper.CreateParameter("CompletedByUID", SqlDbType.Int, ParameterDirection.Input, CompletedByUID),
			ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
			ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo)}
        Return result
    End Get
End Property

 Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
        Dim result As New List(Of SqlParameter)
        ' This holds the same eight parameters as SQLParameters, in a separate list.
        result.AddRange(SQLParameters)
        Return result
    End Get
 End Property

Public Sub New()

End Sub

Public Sub New(ByVal JobTitleGroupID As Integer?, ByVal ParentUserGroupID As Integer?, ByVal TeamMemberUID As Integer?, ByVal TeamRoleID As Integer?, ByVal LocationID As Integer?, ByVal CompletedByUID As Integer?, ByVal DateFrom As Date?, ByVal DateTo As Date?)

	Me.JobTitleGroupID = JobTitleGroupID
	Me.ParentUserGroupID = ParentUserGroupID
	Me.TeamMemberUID = TeamMemberUID
	Me.TeamRoleID = TeamRoleID
	Me.LocationID = LocationID
	Me.CompletedByUID = CompletedByUID
	Me.DateFrom = DateFrom
	Me.DateTo = DateTo

End Sub

Public Function ApplyLinq(ByVal JobTitleGroupID As Integer?, ByVal ParentUserGroupID As Integer?, ByVal TeamMemberUID As Integer?, ByVal TeamRoleID As Integer?, ByVal LocationID As Integer?, ByVal CompletedByUID As Integer?) As CacheItem


    ' The six requested IDs replace this item's own values, while dates and cache metadata are
    ' carried over unchanged.
    Dim myResult = New CacheItem(Me.JobTitleGroupID, Me.ParentUserGroupID, Me.TeamMemberUID, Me.TeamRoleID, Me.LocationID, Me.CompletedByUID, Me.DateFrom, Me.DateTo)
			myResult.JobTitleGroupID = JobTitleGroupID
			myResult.ParentUserGroupID = ParentUserGroupID
			myResult.TeamMemberUID = TeamMemberUID
			myResult.TeamRoleID = TeamRoleID
			myResult.LocationID = LocationID
			myResult.CompletedByUID = CompletedByUID 
    myResult.CacheItemID = Me.CacheItemID
    myResult.CacheExpiryMins = Me.CacheExpiryMins
    myResult.ExpiryDateTime = Me.ExpiryDateTime
    myResult.ProcName = Me.ProcName
    myResult.RootName = Me.RootName
    myResult.RootDisplayName = Me.RootDisplayName
    myResult.IsMaxRows = Me.IsMaxRows

    If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim qry As IEnumerable(Of DataRow)
        Try
            ' For each ID, a requested Nothing lets every row pass. Otherwise the row's column
            ' must be non-null and equal to the requested value. For example, LocationID 5 keeps
            ' rows whose location is 5 and drops rows with no location.
            qry = (From row In MasterData Where
		If(JobTitleGroupID Is Nothing, True, (If(row.Field(Of Integer?)(Fields.JOBTITLEGROUPID) Is Nothing, False, If(JobTitleGroupID Is Nothing, False, row.Field(Of Integer?)(Fields.JOBTITLEGROUPID) = JobTitleGroupID)))) AndAlso
		If(ParentUserGroupID Is Nothing, True, (If(row.Field(Of Integer?)(Fields.PARENTUSERGROUPID) Is Nothing, False, If(ParentUserGroupID Is Nothing, False, row.Field(Of Integer?)(Fields.PARENTUSERGROUPID) = ParentUserGroupID)))) AndAlso
		If(TeamMemberUID Is Nothing, True, (If(row.Field(Of Integer?)(Fields.TEAMMEMBERUID) Is Nothing, False, If(TeamMemberUID Is Nothing, False, row.Field(Of Integer?)(Fields.TEAMMEMBERUID) = TeamMemberUID)))) AndAlso
		If(TeamRoleID Is Nothing, True, (If(row.Field(Of Integer?)(Fields.TEAMROLEID) Is Nothing, False, If(TeamRoleID Is Nothing, False, row.Field(Of Integer?)(Fields.TEAMROLEID) = TeamRoleID)))) AndAlso
		If(LocationID Is Nothing, True, (If(row.Field(Of Integer?)(Fields.LOCATIONID) Is Nothing, False, If(LocationID Is Nothing, False, row.Field(Of Integer?)(Fields.LOCATIONID) = LocationID)))) AndAlso
		If(CompletedByUID Is Nothing, True, (If(row.Field(Of Integer?)(Fields.COMPLETEDBYUID) Is Nothing, False, If(CompletedByUID Is Nothing, False, row.Field(Of Integer?)(Fields.COMPLETEDBYUID) = CompletedByUID))))
                Select row)
        Catch ex As Exception
            ' A failure while building the query is rethrown with the report name, keeping the
            ' original exception as the inner exception.
            Throw New Exception("Linq filtering exception for ProjectQuality_ReportList", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so when no rows match, a schema-only clone
        ' is returned instead.
        If qry IsNot Nothing AndAlso qry.Count > 0 Then
            myResult.MasterData = qry.CopyToDataTable
        Else
            myResult.MasterData = MasterData.Clone
        End If
    Else
        ' Copy includes both schema and rows, so the caller still gets its own table.
        myResult.MasterData = MasterData.Copy
    End If

    Return myResult

End Function

End Class
End Namespace
