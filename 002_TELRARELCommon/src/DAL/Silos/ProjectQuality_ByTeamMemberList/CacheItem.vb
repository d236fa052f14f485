' Holds one cached result set of the team-member quality stored procedure, together with the six
' filter values that produced it. SQLParameters turns those filter values into the procedure's
' input parameters. ApplyLinq later builds a per-request copy whose rows are narrowed to one team
' member, so callers receive a new DataTable and the cached MasterData stays unchanged.
Imports TELRAREL.Common.DAL.Framework
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports System.Security.Principal
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ProjectQuality_ByTeamMemberList


    ''' <summary>
    ''' Extends the framework cache item, which supplies MasterData, ProcName, IsMaxRows and the
    ''' other members used below, with the filters of this query.
    ''' </summary>
    Public Class CacheItem : Inherits Framework.CacheItem

#Region "Standard Properties"
        ''' <summary>
        ''' Filter values sent as the procedure's Int and Date parameters; each may be Nothing.
        ''' </summary>
        Public Property JobTitleGroupID As Integer?
        Public Property ParentUserGroupID As Integer?
        Public Property TeamMemberUID As Integer?
        Public Property LocationID As Integer?
        Public Property DateFrom As Date?
        Public Property DateTo As Date?
#End Region

#Region "Parameters used by the stored procedure"
        ''' <summary>
        ''' Builds a new list of new SqlParameter objects on every read, so each command can receive
        ''' its own instances. The names must match the stored procedure's parameter names.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("JobTitleGroupID", SqlDbType.Int, ParameterDirection.Input, JobTitleGroupID),
                    ParameterHelper.CreateParameter("ParentUserGroupID", SqlDbType.Int, ParameterDirection.Input, ParentUserGroupID),
                    ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, TeamMemberUID),
                    ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
                    ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
                    ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo)
                     }
            End Get
        End Property
        ''' <summary>
        ''' Copies SQLParameters into a separate list, so its count equals the number of procedure
        ''' parameters, six here.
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

        Public Sub New(ByVal JobTitleGroupID As Integer?, ByVal ParentUserGroupID As Integer?, ByVal TeamMemberUID As Integer?, ByVal LocationID As Integer?, ByVal DateFrom As Date?, ByVal DateTo As Date?)
            Me.New()
            Me.JobTitleGroupID = JobTitleGroupID
            Me.ParentUserGroupID = ParentUserGroupID
            Me.TeamMemberUID = TeamMemberUID
            Me.LocationID = LocationID
            Me.DateFrom = DateFrom
            Me.DateTo = DateTo
        End Sub

        ''' <summary>
        ''' Returns a new item that carries this item's filters and cache metadata, except that
        ''' TeamMemberUID is replaced by the argument, and whose MasterData holds only that team
        ''' member's rows. Example: an argument of 42 keeps rows whose TEAMMEMBERUID field equals
        ''' 42, and an argument of Nothing keeps every row.
        ''' </summary>
        Public Function ApplyLinq(ByVal TeamMemberUID As Integer?) As CacheItem
            ' Me.TeamMemberUID goes to the constructor and is then overwritten by the initializer
            ' with the parameter, so the result reports the team member it was filtered for.
            Dim item As New CacheItem(JobTitleGroupID, ParentUserGroupID, Me.TeamMemberUID, LocationID, DateFrom, DateTo) With {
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
                    ' A null field compared with a nullable value yields Nothing, which Where
                    ' treats as false, so rows without a team member are dropped whenever a team
                    ' member is requested. The query is deferred and runs when Count and
                    ' CopyToDataTable enumerate it.
                    linq_data = From row In MasterData
                             Where (Not item.TeamMemberUID.HasValue OrElse row.Field(Of Integer?)(Fields.TEAMMEMBERUID) = item.TeamMemberUID)
                             Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for ProjectQuality_ByTeamMemberList", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so an empty result gets Clone
                ' instead, which copies the schema without rows and leaves the columns readable.
                If linq_data IsNot Nothing AndAlso linq_data.Count > 0 Then
                    item.MasterData = linq_data.CopyToDataTable
                Else
                    item.MasterData = MasterData.Clone
                End If
            Else
                ' Copy duplicates both schema and rows, keeping the returned table separate from
                ' the cached one.
                item.MasterData = MasterData.Copy
            End If
            Return item
        End Function
    End Class
End Namespace
