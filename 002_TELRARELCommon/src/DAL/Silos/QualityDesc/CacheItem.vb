' Holds the QualityDesc result set together with three optional IDs that serve both as
' stored-procedure inputs and as in-memory filters. The API fills MasterData once through
' SQLParameters. ApplyLinq then builds a new item that holds only the rows matching the given IDs
' and keeps the same CacheItemID and expiry. The source item is left unchanged, so one cached
' fetch can serve many filtered views.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.QualityDesc

    ''' <summary>
    ''' CacheItem
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' QualityDescID (Nullable)
        ''' </summary>
        ''' <returns></returns>
        Public Property QualityDescID As Int32?

        ''' <summary>
        ''' TeamRoleID (Nullable)
        ''' </summary>
        ''' <returns></returns>
        Public Property TeamRoleID As Int32?

        ''' <summary>
        ''' JobTitleGroupID (Nullable)
        ''' </summary>
        ''' <returns></returns>
        Public Property JobTitleGroupID As Int32?

        ''' <inheritdoc cref="Framework.CacheItem.SQLParameters" />
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' Built anew on each read, with these three Int inputs in this order; a Nothing ID
                ' is handed to CreateParameter as it is.
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("QualityDescID", SqlDbType.Int, ParameterDirection.Input, QualityDescID),
                    ParameterHelper.CreateParameter("TeamRoleID", SqlDbType.Int, ParameterDirection.Input, TeamRoleID),
                    ParameterHelper.CreateParameter("JobTitleGroupID", SqlDbType.Int, ParameterDirection.Input, JobTitleGroupID)
                }
            End Get
        End Property

        ''' <inheritdoc cref="Framework.CacheItem.LinqParameters" />
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim ListOfSqlParameters As New List(Of SqlParameter)
                ' Copies SQLParameters into a fresh list, so for this item the count is three and
                ' ApplyLinq takes the filtering branch.
                ListOfSqlParameters.AddRange(SQLParameters)
                Return ListOfSqlParameters
            End Get
        End Property

        ''' <inheritdoc />
        Public Sub New()
        End Sub

        ''' <inheritdoc cref="Framework.CacheItem.New" />
        ''' <param name="QualityDescID">QualityDescID (Nullable)</param>
        ''' <param name="TeamRoleID">TeamRoleID (Nullable)</param>
        ''' <param name="JobTitleGroupID">JobTitleGroupID (Nullable)</param>
        Public Sub New(QualityDescID As Int32?, TeamRoleID As Int32?, JobTitleGroupID As Int32?)
            Me.QualityDescID = QualityDescID
            Me.TeamRoleID = TeamRoleID
            Me.JobTitleGroupID = JobTitleGroupID
        End Sub

        ''' <inheritdoc cref="Framework.CacheItem.ApplyLinq" />
        ''' <param name="QualityDescID">QualityDescID (Nullable)</param>
        ''' <param name="TeamRoleID">TeamRoleID (Nullable)</param>
        ''' <param name="JobTitleGroupID">JobTitleGroupID (Nullable)</param>
        ''' <returns></returns>
        Public Function ApplyLinq(QualityDescID As Int32?, TeamRoleID As Int32?, JobTitleGroupID As Int32?) As CacheItem
            ' The constructor values are overwritten at once by the arguments, so the filters on
            ' Me do not carry over to the result.
            Dim NewCacheItem As New CacheItem(Me.QualityDescID, Me.TeamRoleID, Me.JobTitleGroupID)
            'Setup new cache item filter values
            NewCacheItem.QualityDescID = QualityDescID
            NewCacheItem.TeamRoleID = TeamRoleID
            NewCacheItem.JobTitleGroupID = JobTitleGroupID
            'Setup framework properties
            NewCacheItem.CacheItemID = CacheItemID
            NewCacheItem.CacheExpiryMins = CacheExpiryMins
            NewCacheItem.ExpiryDateTime = ExpiryDateTime
            NewCacheItem.ProcName = ProcName
            NewCacheItem.RootName = RootName
            NewCacheItem.RootDisplayName = RootDisplayName
            NewCacheItem.IsMaxRows = IsMaxRows
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' A Nothing argument lets every row pass for that column; otherwise the column
                    ' must equal the argument. A null column gives a Nothing comparison, which
                    ' Where treats as False, so such rows are dropped. Example: of ten rows, three
                    ' with TEAMROLEID 7, ApplyLinq(Nothing, 7, Nothing) keeps those three.
                    rows = From row In MasterData.AsEnumerable()
                           Where (If(QualityDescID Is Nothing, True, row.Field(Of Int32?)(Fields.QUALITYDESCID) = QualityDescID) AndAlso
                                  If(TeamRoleID Is Nothing, True, row.Field(Of Int32?)(Fields.TEAMROLEID) = TeamRoleID) AndAlso
                                  If(JobTitleGroupID Is Nothing, True, row.Field(Of Int32?)(Fields.JOBTITLEGROUPID) = JobTitleGroupID))
                           Select row
                Catch ex As Exception
                    ' The query is deferred, so this Try covers only building it; the rows are
                    ' evaluated later, when they are counted and copied below.
                    Throw New Exception($"Linq filtering exception for QualityDesc", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone
                ' supplies a table with the same columns and no rows.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    NewCacheItem.MasterData = rows.CopyToDataTable()
                Else
                    NewCacheItem.MasterData = MasterData.Clone
                End If
            Else
                ' Copy takes both schema and rows, so the new item never shares a table with the
                ' cached one.
                NewCacheItem.MasterData = MasterData.Copy
            End If
            Return NewCacheItem
        End Function

    End Class

End Namespace
