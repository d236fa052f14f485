' Holds the filters for a project-efficiency-by-client query and turns them into SQL parameters
' for the stored procedure call that the base cache framework runs. It can also derive narrower
' views of a result that is already cached. ApplyLinq is that reuse path: it takes a loaded item
' whose MasterData is filled and keeps its office, service-line, completion and date settings. It
' then swaps in six new filter values and filters the cached rows in memory instead of querying
' again. The base class supplies MasterData and the cache bookkeeping properties that ApplyLinq
' copies across.
Option Explicit On
Option Strict On

Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectEfficiency_ByClientList
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region " Properties "

    ''' <summary>
    ''' For these nullable filters, a value of Nothing in ApplyLinq matches every row for that
    ''' column.
    ''' </summary>
    Public Property ClientID As Integer?
    Public Property JobTitleGroupID As Integer?
    Public Property ParentUserGroupID As Integer?
    Public Property TeamMemberUID As Integer?
    Public Property LocationID As Integer?
    ''' <summary>
    ''' OfficeID, OfficeID_ServiceLineID, IsNotComplete, the dates and IsComplete only travel as SQL
    ''' parameters; ApplyLinq carries them over unchanged and does not filter on them.
    ''' </summary>
    Public Property OfficeID As Integer?
    Public Property OfficeID_ServiceLineID As Integer?
    Public Property IsNotComplete As Boolean
    Public Property DateFrom As Date?
    Public Property DateTo As Date?
    Public Property IsComplete As Boolean
    ''' <summary>
    ''' When True, ApplyLinq keeps only rows whose ISTEAMMEMBERACTIVE column is True; when False it
    ''' keeps every row.
    ''' </summary>
    Public Property IsTeamMemberActive As Boolean

#End Region

#Region " Parameters "

    ''' <summary>
    ''' Overloads hides the base member of the same name. Every read builds a fresh list of twelve
    ''' parameters whose names and SQL types are fixed here and whose values come from the current
    ''' properties.
    ''' </summary>
    Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter) From {
                TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
                TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("JobTitleGroupID", SqlDbType.Int, ParameterDirection.Input, JobTitleGroupID),
                TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("ParentUserGroupID", SqlDbType.Int, ParameterDirection.Input, ParentUserGroupID),
                TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, TeamMemberUID),
                TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
                TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.Input, OfficeID),
                TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("OfficeID_ServiceLineID", SqlDbType.Int, ParameterDirection.Input, OfficeID_ServiceLineID),
                TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsNotComplete", SqlDbType.Bit, ParameterDirection.Input, IsNotComplete),
                TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
                TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
                TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsComplete", SqlDbType.Bit, ParameterDirection.Input, IsComplete),
                TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsTeamMemberActive", SqlDbType.Bit, ParameterDirection.Input, IsTeamMemberActive)
            }

            Return params
        End Get
    End Property

    ''' <summary>
    ''' A separate list holding the same parameters; ApplyLinq only checks that it is non-empty
    ''' before filtering.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)

            Return params
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Sets only the twelve query properties, so cache bookkeeping such as CacheItemID and ProcName
    ''' stays at the base defaults; this is why ApplyLinq copies those values afterwards.
    ''' </summary>
    Public Sub New(ClientID As Integer?,
                   JobTitleGroupID As Integer?,
                   ParentUserGroupID As Integer?,
                   TeamMemberUID As Integer?,
                   LocationID As Integer?,
                   OfficeID As Integer?,
                   OfficeID_ServiceLineID As Integer?,
                   IsNotComplete As Boolean,
                   DateFrom As Date?,
                   DateTo As Date?,
                   IsComplete As Boolean,
                   IsTeamMemberActive As Boolean)
        MyBase.New()

        Me.ClientID = ClientID
        Me.JobTitleGroupID = JobTitleGroupID
        Me.ParentUserGroupID = ParentUserGroupID
        Me.TeamMemberUID = TeamMemberUID
        Me.LocationID = LocationID
        Me.OfficeID = OfficeID
        Me.OfficeID_ServiceLineID = OfficeID_ServiceLineID
        Me.IsNotComplete = IsNotComplete
        Me.DateFrom = DateFrom
        Me.DateTo = DateTo
        Me.IsComplete = IsComplete
        Me.IsTeamMemberActive = IsTeamMemberActive
    End Sub

#End Region

#Region " Linq "

    Public Function ApplyLinq(
        ClientID As Integer?,
        JobTitleGroupID As Integer?,
        ParentUserGroupID As Integer?,
        TeamMemberUID As Integer?,
        LocationID As Integer?,
        IsTeamMemberActive As Boolean
        ) As CacheItem

        ' Starting from this item's values keeps the six settings that are not filtered in memory;
        ' the next lines then overwrite the six filter values with the arguments.
        Dim response As New CacheItem(Me.ClientID, Me.JobTitleGroupID, Me.ParentUserGroupID, Me.TeamMemberUID, Me.LocationID, OfficeID, OfficeID_ServiceLineID, IsNotComplete, DateFrom, DateTo, IsComplete, Me.IsTeamMemberActive)

        'Apply Linq Parameters
        response.ClientID = ClientID
        response.JobTitleGroupID = JobTitleGroupID
        response.ParentUserGroupID = ParentUserGroupID
        response.TeamMemberUID = TeamMemberUID
        response.LocationID = LocationID
        response.IsTeamMemberActive = IsTeamMemberActive

        'Copy CacheItem properties
        response.CacheItemID = CacheItemID
        response.CacheExpiryMins = CacheExpiryMins
        response.ExpiryDateTime = ExpiryDateTime
        response.ProcName = ProcName
        response.RootName = RootName
        response.RootDisplayName = RootDisplayName
        response.IsMaxRows = IsMaxRows

        'Apply the Filter
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim filteredData As IEnumerable(Of DataRow)
            Try
                ' Each clause passes when its filter is Nothing. Otherwise the nullable comparison
                ' must be True, so a row whose column is DBNull is dropped. Example: ClientID 5
                ' keeps rows with CLIENTID 5 and drops rows with 7 or no value, while LocationID
                ' Nothing keeps every location.
                filteredData = From row In MasterData.AsEnumerable
                           Where _
                            (
                                response.ClientID Is Nothing OrElse (response.ClientID IsNot Nothing AndAlso response.ClientID = row.Field(Of Integer?)(Fields.CLIENTID))
                            ) AndAlso
                            (
                                response.JobTitleGroupID Is Nothing OrElse (response.JobTitleGroupID IsNot Nothing AndAlso response.JobTitleGroupID = row.Field(Of Integer?)(Fields.JOBTITLEGROUPID))
                            ) AndAlso
                            (
                                response.ParentUserGroupID Is Nothing OrElse (response.ParentUserGroupID IsNot Nothing AndAlso response.ParentUserGroupID = row.Field(Of Integer?)(Fields.PARENTUSERGROUPID))
                            ) AndAlso
                            (
                                response.TeamMemberUID Is Nothing OrElse (response.TeamMemberUID IsNot Nothing AndAlso response.TeamMemberUID = row.Field(Of Integer?)(Fields.TEAMMEMBERUID))
                            ) AndAlso
                            (
                                response.LocationID Is Nothing OrElse (response.LocationID IsNot Nothing AndAlso response.LocationID = row.Field(Of Integer?)(Fields.LOCATIONID))
                            ) AndAlso
                            (
                                (Not response.IsTeamMemberActive OrElse response.IsTeamMemberActive AndAlso row.Field(Of Boolean)(Fields.ISTEAMMEMBERACTIVE) = True)
                            )
                           Select row
                ' The query is deferred, so ToList forces it here inside the Try. A failure while
                ' reading a field, such as DBNull in ISTEAMMEMBERACTIVE read as Boolean, is then
                ' wrapped with the silo name.
                filteredData = filteredData.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for ProjectEfficiency_ByClientList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone supplies
            ' an empty table with the same columns.
            If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
                response.MasterData = filteredData.CopyToDataTable
            Else
                response.MasterData = MasterData.Clone
            End If

        Else
            ' Copy duplicates the schema and rows, so the derived item does not share a table with
            ' the cached one.
            response.MasterData = MasterData.Copy
        End If

        Return response

    End Function

#End Region

End Class
End Namespace
