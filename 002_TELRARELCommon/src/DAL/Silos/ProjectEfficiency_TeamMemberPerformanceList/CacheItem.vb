' Holds one cached result of the team-member performance query together with the six search values
' that produced it, and turns those values into parameters for the stored procedure call. After a
' fetch fills MasterData, ApplyLinq derives a new item for a caller. That item keeps the cached
' dates and team member, takes the caller's client, project and team role, and carries only the
' matching rows. The cached item itself is left unchanged, so one broad fetch can serve several
' narrower requests.
Namespace DAL.Silos.ProjectEfficiency_TeamMemberPerformanceList
    Public Class CacheItem : Inherits Framework.CacheItem

#Region " Search parameters "
        ''' <summary>
        ''' Nothing leaves a search value unset. ApplyLinq filters on ClientID, ProjectID and
        ''' TeamRoleID only when they hold a value.
        ''' </summary>
        Public Property DateFrom As Date?
        Public Property DateTo As Date?
        Public Property ClientID As Integer?
        Public Property ProjectID As Integer?
        Public Property TeamMemberUID As Integer?
        Public Property TeamRoleID As Integer?
#End Region

#Region " Collection Properties "
        ''' <summary>
        ''' Builds a fresh list on every read from the current property values, always six entries
        ''' in the order DateFrom, DateTo, ClientID, ProjectID, TeamMemberUID, TeamRoleID.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From
                    {
                    Helpers.ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, Me.DateFrom),
                    Helpers.ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, Me.DateTo),
                    Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID),
                    Helpers.ParameterHelper.CreateParameter("ProjectID", SqlDbType.Int, ParameterDirection.Input, Me.ProjectID),
                    Helpers.ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, Me.TeamMemberUID),
                    Helpers.ParameterHelper.CreateParameter("TeamRoleID", SqlDbType.Int, ParameterDirection.Input, Me.TeamRoleID)
                     }
            End Get
        End Property
        ''' <summary>
        ''' Returns the same six entries as SQLParameters in a separate list, so its count is always
        ''' six and ApplyLinq always takes its filtering branch.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim parameters = New List(Of Microsoft.Data.SqlClient.SqlParameter)
                parameters.AddRange(Me.SQLParameters)

                Return parameters
            End Get
        End Property
#End Region

#Region " Constructors "
        ''' <summary>
        ''' Leaves all six search values as Nothing.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Sub New(DateFrom As Date?, DateTo As Date?,
                       ClientID As Integer?, ProjectID As Integer?,
                       TeamMemberUID As Integer?, TeamRoleID As Integer?)
            Me.DateFrom = DateFrom
            Me.DateTo = DateTo
            Me.ClientID = ClientID
            Me.ProjectID = ProjectID
            Me.TeamMemberUID = TeamMemberUID
            Me.TeamRoleID = TeamRoleID

        End Sub
#End Region

#Region " Generic Apply Linq Function "
        ''' <summary>
        ''' Example: a cached item fetched with ClientID Nothing holds rows for every client.
        ''' Calling ApplyLinq(5, Nothing, Nothing) copies its dates and team member, sets ClientID
        ''' to 5 and keeps only rows whose CLIENTID column is 5, with project and team role left
        ''' unfiltered.
        ''' </summary>
        Public Function ApplyLinq(ClientID As Integer?, ProjectID As Integer?, TeamRoleID As Integer?) As CacheItem
            ' Create output cacheitem holder
            Dim result As New CacheItem(Me.DateFrom, Me.DateTo, Me.ClientID, Me.ProjectID, Me.TeamMemberUID, Me.TeamRoleID) With
            {
              .ClientID = ClientID,
              .ProjectID = ProjectID,
              .TeamRoleID = TeamRoleID,
              .CacheItemID = Me.CacheItemID,
              .CacheExpiryMins = Me.CacheExpiryMins,
              .ExpiryDateTime = Me.ExpiryDateTime,
              .ProcName = Me.ProcName,
              .RootName = Me.RootName,
              .RootDisplayName = Me.RootDisplayName,
              .IsMaxRows = Me.IsMaxRows
            }

            ' Apply Linq Filtering, based on current and incoming search parameters
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                ' Apply Linq search params to cache and the inject into a new cache to be returned to calling search object.
                Dim filteredData As IEnumerable(Of DataRow)
                Try
                    ' The query is deferred, so rows are read only when Count and CopyToDataTable
                    ' run below, each enumerating MasterData again.
                    filteredData = (From row In Me.MasterData
                                    Where (If(result.ClientID IsNot Nothing,
                                        If(result.ClientID Is Nothing, False,
                                        row.Field(Of Integer?)(Fields.CLIENTID) = result.ClientID), True)) AndAlso
                                    (If(result.ProjectID IsNot Nothing,
                                        If(result.ProjectID Is Nothing, False,
                                        row.Field(Of Integer?)(Fields.PROJECTID) = result.ProjectID), True)) AndAlso
                                    (If(result.TeamRoleID IsNot Nothing,
                                        If(result.TeamRoleID Is Nothing, False,
                                        row.Field(Of Integer?)(Fields.TEAMROLEID) = result.TeamRoleID), True))
                                    Select row)
                Catch ex As Exception
                    ' Wraps the failure with the silo name, keeping the original as the inner
                    ' exception.
                    Throw New Exception("Linq filtering exception for ProjectEfficiency_TeamMemberPerformanceList", ex)
                End Try

                If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
                    ' Copy filtered data into cache
                    result.MasterData = filteredData.CopyToDataTable
                Else
                    ' CopyToDataTable cannot be used on an empty sequence, so when no rows match,
                    ' an empty table with the same columns is returned instead.
                    result.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Set the cache master data from the incoming search result 
                result.MasterData = Me.MasterData.Copy
            End If

            ' Return the cacheitem to the search object
            Return result

        End Function
#End Region

    End Class
End Namespace
