Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.Project_PipelinePerformanceByTeamRoleList

    ''' <summary>
    ''' One cached result of the proc. The five parameter properties act both as the cache key in
    ''' API.Get and as the in-memory filters in ApplyLinq.
    ''' </summary>
    Public Class CacheItem

        Inherits TELRAREL.Common.DAL.Framework.CacheItem
#Region " PARAMS "
        Public Property HasNoParentProject As Boolean
        Public Property ReportDate As Date?
        Public Property InHouseKPIStatusID As Integer?
        Public Property RoleKPIStatusID As Integer?
        Public Property TeamRoleID As Integer?
#End Region
#Region " SQLParameters "
        ''' <summary>
        ''' Names and types must match the proc's parameters. A new list of new SqlParameter objects
        ''' is built on every read.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                    ParameterHelper.CreateParameter("HasNoParentProject", SqlDbType.Bit, ParameterDirection.Input, HasNoParentProject),
                    ParameterHelper.CreateParameter("ReportDate", SqlDbType.Date, ParameterDirection.Input, ReportDate),
                    ParameterHelper.CreateParameter("InHouseKPIStatusID", SqlDbType.Int, ParameterDirection.Input, InHouseKPIStatusID),
                    ParameterHelper.CreateParameter("RoleKPIStatusID", SqlDbType.Int, ParameterDirection.Input, RoleKPIStatusID),
                    ParameterHelper.CreateParameter("TeamRoleID", SqlDbType.Int, ParameterDirection.Input, TeamRoleID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Always holds the five SQL parameters, so its Count is never 0 and ApplyLinq always takes
        ''' the filtering branch.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim _LinqParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
                _LinqParameters.AddRange(SQLParameters)
                Return _LinqParameters
            End Get
        End Property
#End Region

        Public Sub New()
        End Sub

        Public Sub New(HasNoParentProject As Boolean,
                       ReportDate As Date?,
                       InHouseKPIStatusID As Integer?,
                       RoleKPIStatusID As Integer?,
                       TeamRoleID As Integer?)
            Me.HasNoParentProject = HasNoParentProject
            Me.ReportDate = ReportDate
            Me.InHouseKPIStatusID = InHouseKPIStatusID
            Me.RoleKPIStatusID = RoleKPIStatusID
            Me.TeamRoleID = TeamRoleID
        End Sub

        ''' <summary>
        ''' Returns a new item whose filters are the passed values, replacing this item's. A Nothing
        ''' filter keeps every row, and a row whose column is null never matches a set filter. For
        ''' example, with cached TeamRoleID Nothing and 5 passed, only rows with TEAMROLEID 5 are
        ''' kept.
        ''' </summary>
        Public Function ApplyLinq(InHouseKPIStatusID As Integer?,
                                  RoleKPIStatusID As Integer?,
                                  TeamRoleID As Integer?) As CacheItem
            'return a new instance of the class with a new datatable filtered by the passed params
            Dim newitem As New CacheItem(HasNoParentProject, ReportDate, Me.InHouseKPIStatusID, Me.RoleKPIStatusID, Me.TeamRoleID) With {.InHouseKPIStatusID = InHouseKPIStatusID, .RoleKPIStatusID = RoleKPIStatusID, .TeamRoleID = TeamRoleID, .CacheItemID = CacheItemID, .CacheExpiryMins = CacheExpiryMins, .ExpiryDateTime = ExpiryDateTime, .ProcName = ProcName, .RootName = RootName, .RootDisplayName = RootDisplayName, .IsMaxRows = IsMaxRows}
            'only filter when there are linq params, otherwise pass the full master data back
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                '  filter the master data by the passed params and build a linq filtered datatable from it
                Dim dtLinq As IEnumerable(Of DataRow)
                ' The query is deferred: rows are read only at Count and CopyToDataTable below,
                ' after this Try.
                Try
                    dtLinq = From row In MasterData
                             Where (Not newitem.InHouseKPIStatusID.HasValue OrElse (newitem.InHouseKPIStatusID.HasValue AndAlso row.Field(Of Integer?)(Fields.INHOUSEKPISTATUSID) = newitem.InHouseKPIStatusID)) AndAlso
                                   (Not newitem.RoleKPIStatusID.HasValue OrElse (newitem.RoleKPIStatusID.HasValue AndAlso row.Field(Of Integer?)(Fields.ROLEKPISTATUSID) = newitem.RoleKPIStatusID)) AndAlso
                                   (Not newitem.TeamRoleID.HasValue OrElse (newitem.TeamRoleID.HasValue AndAlso row.Field(Of Integer?)(Fields.TEAMROLEID) = newitem.TeamRoleID))
                             Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for Project_PipelinePerformanceByTeamRoleList", ex)
                End Try
                'if the linq produced rows then copy into new datatable
                If dtLinq IsNot Nothing AndAlso dtLinq.Count > 0 Then
                    ' CopyToDataTable throws on an empty sequence, hence the Clone branch, which
                    ' keeps the schema with no rows.
                    newitem.MasterData = dtLinq.CopyToDataTable
                Else
                    'if no rows matched copy no rows returned datatable into new item
                    newitem.MasterData = MasterData.Clone
                End If
            Else
                'if there are no linq params copy the master data to the new item data object
                'this will contain the data for the proc exec with no where filter
                newitem.MasterData = MasterData.Copy
            End If
            'return the new cache item whether containing meaningful data or not
            Return newitem
        End Function
    End Class
End Namespace
