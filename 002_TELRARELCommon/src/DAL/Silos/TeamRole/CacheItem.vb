' Holds one cached TeamRole result set together with the three filter values it was queried with,
' and builds the SQL parameters for those values. ApplyLinq produces a new item that carries the
' same cache bookkeeping and a fresh DataTable narrowed in memory to a requested role ID and
' flags, so the cached table itself is not handed out. The filter reads its columns through the
' names in Fields.
Imports System.ComponentModel
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient


Namespace DAL.Silos.TeamRole
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property TeamRoleID As Integer?
        Public Property HasRoleKPI As Boolean
        Public Property HasQualityRating As Boolean

        ''' <summary>
        ''' Builds a new list on every read. A Nothing TeamRoleID is handed to the parameter helper
        ''' unchanged, and both flags are always sent as bits.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {DAL.Helpers.ParameterHelper.CreateParameter("TeamRoleID", SqlDbType.Int, ParameterDirection.Input, TeamRoleID),
                                                      DAL.Helpers.ParameterHelper.CreateParameter("HasRoleKPI", SqlDbType.Bit, ParameterDirection.Input, HasRoleKPI),
                                                      DAL.Helpers.ParameterHelper.CreateParameter("HasQualityRating", SqlDbType.Bit, ParameterDirection.Input, HasQualityRating)}
            End Get
        End Property

        ''' <summary>
        ''' Copies SQLParameters into a separate list, and its count decides in ApplyLinq whether
        ''' filtering runs.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim outList As New List(Of SqlParameter)
                outList.AddRange(SQLParameters)
                Return outList
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal TeamRoleID As Integer?, ByVal HasRoleKPI As Boolean, ByVal HasQualityRating As Boolean)
            Me.TeamRoleID = TeamRoleID
            Me.HasRoleKPI = HasRoleKPI
            Me.HasQualityRating = HasQualityRating

        End Sub

        ''' <summary>
        ''' Example: for TeamRoleID 5, HasRoleKPI True and HasQualityRating False, rows are kept
        ''' where TEAMROLEID is 5 and HASROLEKPI is true, whatever HASQUALITYRATING holds. A False
        ''' flag or a Nothing ID switches its own test off.
        ''' </summary>
        Public Overloads Function ApplyLinq(ByVal TeamRoleID As Integer?, ByVal HasRoleKPI As Boolean, ByVal HasQualityRating As Boolean) As CacheItem
            Dim outCacheItem As New CacheItem(Me.TeamRoleID, Me.HasRoleKPI, Me.HasQualityRating)
            outCacheItem.TeamRoleID = TeamRoleID
            outCacheItem.HasRoleKPI = HasRoleKPI
            outCacheItem.HasQualityRating = HasQualityRating

            outCacheItem.CacheItemID = Me.CacheItemID
            outCacheItem.CacheExpiryMins = Me.CacheExpiryMins
            outCacheItem.ExpiryDateTime = Me.ExpiryDateTime

            outCacheItem.ProcName = Me.ProcName
            outCacheItem.RootName = Me.RootName
            outCacheItem.RootDisplayName = Me.RootDisplayName
            outCacheItem.IsMaxRows = Me.IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim filteredRows As IEnumerable(Of DataRow)
                Try
                    filteredRows = Me.MasterData.AsEnumerable.
                        Where(Function(row As DataRow) (outCacheItem.TeamRoleID Is Nothing OrElse row.Field(Of Integer?)(Fields.TEAMROLEID) = outCacheItem.TeamRoleID) AndAlso
                                                       (Not outCacheItem.HasRoleKPI OrElse row.Field(Of Boolean)(Fields.HASROLEKPI) = outCacheItem.HasRoleKPI) AndAlso
                                                       (Not outCacheItem.HasQualityRating OrElse row.Field(Of Boolean)(Fields.HASQUALITYRATING) = outCacheItem.HasQualityRating)).
                        Select(Function(row) row)
                    ' Forces the query to run here, inside the Try, so a failing row.Field read
                    ' surfaces wrapped by the catch below rather than at a later enumeration.
                    filteredRows = filteredRows.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TeamRole", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so when nothing matches the result
                ' gets an empty clone with the same columns.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    outCacheItem.MasterData = filteredRows.CopyToDataTable
                Else
                    outCacheItem.MasterData = Me.MasterData.Clone
                End If
            Else
                outCacheItem.MasterData = Me.MasterData.Copy
            End If
            Return outCacheItem
        End Function

    End Class

End Namespace
