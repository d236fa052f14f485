' Describes one TimesheetKPI_SummaryList request and its cached result, extending the framework
' CacheItem with six filter arguments. The same values feed SQLParameters for the stored procedure
' call in API.Get, and through LinqParameters they decide whether ApplyLinq filters rows in
' memory. ApplyLinq leaves the item it runs on unchanged: it builds a new item with the requested
' filters and its own table of matching rows, so one cached table can serve many filter
' combinations.
Imports Microsoft.Data.SqlClient

Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TimesheetKPI_SummaryList

Public Class CacheItem

    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Overloads hides base members of the same name; these six values are both the key that
    ''' API.Get compares and the stored procedure arguments.
    ''' </summary>
    Public Overloads Property DateFrom As Date?

    Public Overloads Property DateTo As Date?

    Public Overloads Property JobTitleGroupID As Integer?

    Public Overloads Property LocationID As Integer?

    Public Overloads Property ParentUserGroupID As Integer?

    Public Overloads Property TeamMemberUID As Integer?

    ''' <summary>
    ''' Builds a new list of six input parameters on every read, so each caller gets its own
    ''' SqlParameter objects.
    ''' </summary>
    Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)

        Get
            Return New List(Of SqlParameter)(New SqlParameter() {
                    ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
                     ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
                     ParameterHelper.CreateParameter("JobTitleGroupID", SqlDbType.Int, ParameterDirection.Input, JobTitleGroupID),
                     ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
                     ParameterHelper.CreateParameter("ParentUserGroupID", SqlDbType.Int, ParameterDirection.Input, ParentUserGroupID),
                     ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, TeamMemberUID)
                 })

        End Get

    End Property

    ''' <summary>
    ''' Copies SQLParameters into a fresh list; ApplyLinq filters only when this list is non-empty.
    ''' </summary>
    Public Overloads ReadOnly Property LinqParameters As List(Of SqlParameter)

        Get

            Dim params As New List(Of SqlParameter)

            params.AddRange(SQLParameters)

            Return params

        End Get

    End Property

    Public Sub New()
        ' blank
    End Sub

    Public Sub New(
        ByVal DateFrom As Date?,
        ByVal DateTo As Date?,
        ByVal JobTitleGroupID As Integer?,
        ByVal LocationID As Integer?,
        ByVal ParentUserGroupID As Integer?,
        ByVal TeamMemberUID As Integer?
        )

        Me.DateFrom = DateFrom
        Me.DateTo = DateTo
        Me.JobTitleGroupID = JobTitleGroupID
        Me.LocationID = LocationID
        Me.ParentUserGroupID = ParentUserGroupID
        Me.TeamMemberUID = TeamMemberUID

    End Sub

    ''' <summary>
    ''' Returns a new item holding only the matching rows of this item's MasterData, carrying over
    ''' the ID, expiry, procedure names and IsMaxRows.
    ''' </summary>
    Public Overloads Function ApplyLinq(
        ByVal JobTitleGroupID As Integer?,
        ByVal LocationID As Integer?,
        ByVal ParentUserGroupID As Integer?,
        ByVal TeamMemberUID As Integer?
        ) As CacheItem

        ' The filters taken from Me are replaced just below, so only the dates come from this
        ' item.
        Dim cacheItemToReturn As New CacheItem(DateFrom, DateTo, Me.JobTitleGroupID, Me.LocationID, Me.ParentUserGroupID, Me.TeamMemberUID)

        cacheItemToReturn.JobTitleGroupID = JobTitleGroupID
        cacheItemToReturn.LocationID = LocationID
        cacheItemToReturn.ParentUserGroupID = ParentUserGroupID
        cacheItemToReturn.TeamMemberUID = TeamMemberUID

        cacheItemToReturn.CacheItemID = CacheItemID
        cacheItemToReturn.CacheExpiryMins = CacheExpiryMins
        cacheItemToReturn.ExpiryDateTime = ExpiryDateTime

        cacheItemToReturn.ProcName = ProcName
        cacheItemToReturn.RootName = RootName
        cacheItemToReturn.RootDisplayName = RootDisplayName

        cacheItemToReturn.IsMaxRows = IsMaxRows

        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

            Dim query As IEnumerable(Of DataRow)

            Try

                ' A requested filter of Nothing lets every row pass; a set filter keeps the rows
                ' whose column equals it. Example: LocationID 5 keeps rows with LOCATIONID 5 and
                ' drops rows with 7 or null. The query is deferred, so rows are read only at Count
                ' and CopyToDataTable.
                query = From row In Me.MasterData
                        Where (If(cacheItemToReturn.JobTitleGroupID IsNot Nothing, (If(cacheItemToReturn.JobTitleGroupID Is Nothing, False, row.Field(Of Integer?)(Fields.JOBTITLEGROUPID) = cacheItemToReturn.JobTitleGroupID)), True)) AndAlso
                              (If(cacheItemToReturn.LocationID IsNot Nothing, (If(cacheItemToReturn.LocationID Is Nothing, False, row.Field(Of Integer?)(Fields.LOCATIONID) = cacheItemToReturn.LocationID)), True)) AndAlso
                              (If(cacheItemToReturn.ParentUserGroupID IsNot Nothing, (If(cacheItemToReturn.ParentUserGroupID Is Nothing, False, row.Field(Of Integer?)(Fields.PARENTUSERGROUPID) = cacheItemToReturn.ParentUserGroupID)), True)) AndAlso
                              (If(cacheItemToReturn.TeamMemberUID IsNot Nothing, (If(cacheItemToReturn.TeamMemberUID Is Nothing, False, row.Field(Of Integer?)(Fields.TEAMMEMBERUID) = cacheItemToReturn.TeamMemberUID)), True))
                        Select row

            Catch ex As Exception

                Throw New Exception("Linq filtering exception for TimesheetKPI_SummaryList", ex)

            End Try

            ' Copy the filtered data rows to the output refreshed cache item

            If query IsNot Nothing AndAlso query.Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, hence the Count check; an empty
                ' result gets Clone instead, which copies the schema without rows.
                cacheItemToReturn.MasterData = query.CopyToDataTable
                ' LINQ query copy to data table
            Else
                cacheItemToReturn.MasterData = MasterData.Clone
                ' Empty table
            End If

        Else
            ' Copy duplicates both schema and rows, so the caller cannot alter the cached table.
            cacheItemToReturn.MasterData = MasterData.Copy

            ' return this class' data table
            ' Full data table
        End If

        Return cacheItemToReturn

    End Function

End Class

End Namespace
