' Describes one cached result of the procedure: the eleven filter values behind it, the parameter
' list built from them, and a method that derives a narrowed copy. API.Get creates an item from
' the request, sends SQLParameters to the procedure, stores the item, and later calls ApplyLinq on
' whichever item it serves. ApplyLinq leaves the cached item's table untouched and returns a new
' item whose rows meet the requested team member filters.
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.ProjectEfficiency_ByTeamMemberList
''' <summary>
''' ProjectEfficiency_ByTeamMemberList: Cache item.
''' </summary>
''' <remarks>
''' Summary	:- define the objects required for caching the results of this GetProjectEfficiency_ByTeamMemberList Stored Procedure DataReader.
''' Comments:-
''' </remarks>

Public Class CacheItem

    Inherits Framework.CacheItem

    ''' <summary>
    ''' Filter values; API.Get compares them against a request when deciding whether this item can
    ''' be reused.
    ''' </summary>
    Public Property IsNotComplete As Boolean
    Public Property JobTitleGroupID As Integer?
    Public Property LocationID As Integer?
    Public Property OfficeID As Integer?
    Public Property OfficeID_ServiceLineID As Integer?
    Public Property ParentUserGroupID As Integer?
    Public Property TeamMemberUID As Integer?
    Public Property DateFrom As Date?
    Public Property DateTo As Date?
    Public Property IsComplete As Boolean
    Public Property IsTeamMemberActive As Boolean

    ''' <summary>
    ''' Builds a new list on every read, with one input parameter per filter, named for the
    ''' procedure's parameters. The command in API.Get and the stored Parameters value therefore
    ''' come from separate reads.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get

            Return New List(Of SqlClient.SqlParameter) From {
                 ParameterHelper.CreateParameter("IsNotComplete", SqlDbType.Bit, ParameterDirection.Input, IsNotComplete),
                 ParameterHelper.CreateParameter("JobTitleGroupID", SqlDbType.Int, ParameterDirection.Input, JobTitleGroupID),
                 ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
                 ParameterHelper.CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.Input, OfficeID),
                 ParameterHelper.CreateParameter("OfficeID_ServiceLineID", SqlDbType.Int, ParameterDirection.Input, OfficeID_ServiceLineID),
                 ParameterHelper.CreateParameter("ParentUserGroupID", SqlDbType.Int, ParameterDirection.Input, ParentUserGroupID),
                 ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, TeamMemberUID),
                 ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
                 ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
                 ParameterHelper.CreateParameter("IsComplete", SqlDbType.Bit, ParameterDirection.Input, IsComplete),
                 ParameterHelper.CreateParameter("IsTeamMemberActive", SqlDbType.Bit, ParameterDirection.Input, IsTeamMemberActive)
                }

        End Get
    End Property

    ''' <summary>
    ''' A new list holding the SQLParameters entries. Its count is always eleven, so ApplyLinq
    ''' always takes its filtering branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim params As New List(Of SqlClient.SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

    ''' <summary>
    ''' Parameterless constructor leaves every filter at its default value.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(IsNotComplete As Boolean, JobTitleGroupID As Integer?, LocationID As Integer?, OfficeID As Integer?, OfficeID_ServiceLineID As Integer?, ParentUserGroupID As Integer?, TeamMemberUID As Integer?, DateFrom As Date?, DateTo As Date?, IsComplete As Boolean, IsTeamMemberActive As Boolean)
        Me.IsNotComplete = IsNotComplete
        Me.JobTitleGroupID = JobTitleGroupID
        Me.LocationID = LocationID
        Me.OfficeID = OfficeID
        Me.OfficeID_ServiceLineID = OfficeID_ServiceLineID
        Me.ParentUserGroupID = ParentUserGroupID
        Me.TeamMemberUID = TeamMemberUID
        Me.DateFrom = DateFrom
        Me.DateTo = DateTo
        Me.IsComplete = IsComplete
        Me.IsTeamMemberActive = IsTeamMemberActive
    End Sub

    ''' <summary>
    ''' Copies identity and metadata from this item, then overwrites the four Linq-filterable values
    ''' with the caller's. The result describes the narrower request while keeping this item's cache
    ''' ID.
    ''' </summary>
    Public Function ApplyLinq(JobTitleGroupID As Integer?, ParentUserGroupID As Integer?, TeamMemberUID As Integer?, IsTeamMemberActive As Boolean) As CacheItem

        Dim result As New CacheItem(IsNotComplete:=Me.IsNotComplete, JobTitleGroupID:=Me.JobTitleGroupID, LocationID:=Me.LocationID, OfficeID:=Me.OfficeID, OfficeID_ServiceLineID:=Me.OfficeID_ServiceLineID, ParentUserGroupID:=Me.ParentUserGroupID, TeamMemberUID:=Me.TeamMemberUID, DateFrom:=Me.DateFrom, DateTo:=Me.DateTo, IsComplete:=Me.IsComplete, IsTeamMemberActive:=Me.IsTeamMemberActive)

        result.JobTitleGroupID = JobTitleGroupID
        result.ParentUserGroupID = ParentUserGroupID
        result.TeamMemberUID = TeamMemberUID
        result.IsTeamMemberActive = IsTeamMemberActive

        result.CacheItemID = Me.CacheItemID
        result.CacheExpiryMins = Me.CacheExpiryMins
        result.ExpiryDateTime = Me.ExpiryDateTime
        result.ProcName = Me.ProcName
        result.RootName = Me.RootName
        result.RootDisplayName = Me.RootDisplayName
        result.IsMaxRows = Me.IsMaxRows

        If Me.LinqParameters IsNot Nothing _
        AndAlso Me.LinqParameters.Count > 0 Then

            Dim qry As IEnumerable(Of DataRow)

            Try
                ' A Nothing filter value lets every row through, and a set value keeps rows whose
                ' column equals it. IsTeamMemberActive True keeps rows whose ISTEAMMEMBERACTIVE is
                ' true, while False keeps all rows. Example: TeamMemberUID 12, with the rest
                ' Nothing or False, keeps only rows with TEAMMEMBERUID 12.
                qry = From row As DataRow In Me.MasterData
                      Where If(result.JobTitleGroupID Is Nothing, True, If(result.JobTitleGroupID Is Nothing, False, row.Field(Of Integer?)(Fields.JOBTITLEGROUPID) = result.JobTitleGroupID)) _
                AndAlso If(result.ParentUserGroupID Is Nothing, True, If(result.ParentUserGroupID Is Nothing, False, row.Field(Of Integer?)(Fields.PARENTUSERGROUPID) = result.ParentUserGroupID)) _
                AndAlso If(result.TeamMemberUID Is Nothing, True, If(result.TeamMemberUID Is Nothing, False, row.Field(Of Integer?)(Fields.TEAMMEMBERUID) = result.TeamMemberUID)) _
                AndAlso If(result.IsTeamMemberActive, If(result.IsTeamMemberActive = True, row.Field(Of Boolean)(Fields.ISTEAMMEMBERACTIVE), False), True)
                      Select row
                ' Materialises the query inside the Try so column or cast errors raised by
                ' row.Field are wrapped in the exception below.
                qry = qry.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for ProjectEfficiency_ByTeamMemberList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so no match yields a Clone, which has
            ' the columns but no rows.
            If qry IsNot Nothing _
            AndAlso qry.Count > 0 Then result.MasterData = qry.CopyToDataTable _
            Else result.MasterData = Me.MasterData.Clone
        Else
            ' Full copy, so the result does not share the cached table.
            result.MasterData = Me.MasterData.Copy
        End If

        Return result
    End Function

End Class
End Namespace
