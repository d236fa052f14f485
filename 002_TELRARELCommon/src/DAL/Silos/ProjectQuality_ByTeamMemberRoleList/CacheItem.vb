' Holds one cached result of the team-member-role quality procedure together with the seven
' filters that produced it, and API.Get compares those filters to choose a cached item.
' SQLParameters turns the filters into procedure inputs. ApplyLinq produces the per-request copy,
' narrowed to one team member, that Get returns, and the cached MasterData stays unchanged.
Imports TELRAREL.Common.DAL.Framework
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports System.Security.Principal
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ProjectQuality_ByTeamMemberRoleList

    ''' <summary>
    ''' MasterData, the cache metadata and IsMaxRows come from the framework base class; this type
    ''' adds the seven filters that API.Get compares.
    ''' </summary>
    Public Class CacheItem : Inherits Framework.CacheItem

#Region "Standard Properties for all APIs"
        ''' <summary>
        ''' Each filter may be Nothing. API.Get treats a cached TeamMemberUID of Nothing as covering
        ''' every team member, while the other filters must match.
        ''' </summary>
        Public Property JobTitleGroupID As Integer?
        Public Property ParentUserGroupID As Integer?
        Public Property TeamMemberUID As Integer?
        Public Property TeamRoleID As Integer?
        Public Property LocationID As Integer?
        Public Property DateFrom As Date?
        Public Property DateTo As Date?
#End Region

#Region "Parameters used by the stored procedure"
        ''' <summary>
        ''' Returns a new list of new SqlParameter objects on every read, so the list given to a
        ''' command is never shared with another parameter collection.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("JobTitleGroupID", SqlDbType.Int, ParameterDirection.Input, JobTitleGroupID),
                    ParameterHelper.CreateParameter("ParentUserGroupID", SqlDbType.Int, ParameterDirection.Input, ParentUserGroupID),
                    ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, TeamMemberUID),
                    ParameterHelper.CreateParameter("TeamRoleID", SqlDbType.Int, ParameterDirection.Input, TeamRoleID),
                    ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
                    ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
                    ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo)
                     }
            End Get
        End Property
        ''' <summary>
        ''' A copy of SQLParameters, so its count is seven.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim linq_parameters As New List(Of SqlParameter)
                linq_parameters.AddRange(SQLParameters)
                Return linq_parameters
            End Get
        End Property
#End Region

        Public Sub New()
        End Sub

        Public Sub New(ByVal JobTitleGroupID As Integer?, ByVal ParentUserGroupID As Integer?, ByVal TeamMemberUID As Integer?, ByVal TeamRoleID As Integer?, ByVal LocationID As Integer?, ByVal DateFrom As Date?, ByVal DateTo As Date?)
            Me.New()
            Me.JobTitleGroupID = JobTitleGroupID
            Me.ParentUserGroupID = ParentUserGroupID
            Me.TeamMemberUID = TeamMemberUID
            Me.TeamRoleID = TeamRoleID
            Me.LocationID = LocationID
            Me.DateFrom = DateFrom
            Me.DateTo = DateTo
        End Sub

        ''' <summary>
        ''' Builds the result that API.Get returns: filters and cache metadata are copied,
        ''' TeamMemberUID becomes the argument, and MasterData keeps only the matching rows.
        ''' Example: a cached item covering all team members, called with 42, returns only the rows
        ''' whose TEAMMEMBERUID is 42.
        ''' </summary>
        Public Function ApplyLinq(ByVal TeamMemberUID As Integer?) As CacheItem
            ' The constructor receives Me.TeamMemberUID, but the initializer overwrites it with
            ' the argument.
            Dim item As New CacheItem(JobTitleGroupID, ParentUserGroupID, Me.TeamMemberUID, TeamRoleID, LocationID, DateFrom, DateTo) With {
                .TeamMemberUID = TeamMemberUID,
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
            }
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim linq_data As IEnumerable(Of DataRow)
                Try
                    ' A null TEAMMEMBERUID in a row compares as Nothing, which Where treats as
                    ' false, so such rows are excluded when a team member is given. The query runs
                    ' lazily when Count and CopyToDataTable enumerate it.
                    linq_data = From row In MasterData
                             Where (Not item.TeamMemberUID.HasValue OrElse row.Field(Of Integer?)(Fields.TEAMMEMBERUID) = item.TeamMemberUID)
                             Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for ProjectQuality_ByTeamMemberRoleList", ex)
                End Try
                ' An empty match cannot go through CopyToDataTable, which throws when there are no
                ' rows, so Clone supplies the columns with no rows.
                If linq_data IsNot Nothing AndAlso linq_data.Count > 0 Then
                    item.MasterData = linq_data.CopyToDataTable
                Else
                    item.MasterData = MasterData.Clone
                End If
            Else
                ' Copy gives an independent table holding all the rows.
                item.MasterData = MasterData.Copy
            End If
            Return item
        End Function
    End Class

End Namespace
