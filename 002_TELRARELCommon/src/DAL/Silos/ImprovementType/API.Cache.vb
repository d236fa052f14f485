' Serves ImprovementType rows from the usp_GetImprovementType stored procedure through an
' in-memory cache kept by each API instance. Get first enforces row security and resolves the
' optional user, then removes expired items and searches the rest for one it can reuse. If none
' fits, it runs the procedure, caps the rows at MaxRows and adds the new item to the cache. In
' every successful case, CacheItem.ApplyLinq returns a filtered copy so the cached table stays
' untouched. The ID on CacheItem is both the procedure parameter and the filter, and Fields holds
' the column names.
Imports System.ComponentModel
Imports System.Linq
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace DAL.Silos.ImprovementType
    ''' <summary>
    ''' The cache list belongs to the instance, so separate API objects never share loaded items;
    ''' the credentials from the constructor serve every load.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' The expiry sweep in Get removes every item and re-adds the live ones, so the
        ''' collection's order shifts on each call.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "ImprovementType"

        ''' <summary>
        ''' Returns False both when no item has this CacheItemID and when more than one has it.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Leaving ImprovementTypeID null requests all rows. Leaving WebUID null skips the user
        ''' lookup, unless row security stops the call first. Early exits and failed loads hand back
        ''' the unfiltered working item; success returns the ApplyLinq copy.
        ''' </summary>
        Public Function [Get](Optional ImprovementTypeID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            ' This fresh item is replaced by any cached item chosen below.
            Dim currentItem As New CacheItem(ImprovementTypeID) With {.ProcName = "usp_GetImprovementType", .RootName = "ImprovementType", .RootDisplayName = "ImprovementType"}
            Dim currentUserComposite As String = Nothing

            LastActivityDateTime = DateTime.Now

            Try

                'NOTE: Currently, if row security for this table is ON then only return data if the WebUID value is passed

                If IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ' Exits before the cache sweep or any query, leaving MasterData empty for
                    ' callers without WebUID while row security is on.
                    currentItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return currentItem
                End If

                If WebUID IsNot Nothing Then
                    Dim userResult = DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not userResult.Success Then
                        currentItem.Finalise(currentUserComposite, Nothing, userResult.ExtendedErrorMessage)
                        Return currentItem
                    End If
                    ' Takes the composite name from the first row, so a successful lookup must
                    ' return at least one row.
                    currentUserComposite = userResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                'Clear any expired cache items
                For n = 1 To CacheItemList.Count
                    ' Count is evaluated once. Each pass removes one item from the front of the
                    ' default queue-backed collection and re-adds it at the back if it is still
                    ' live, so each starting item is examined exactly once. Example: four items
                    ' with two expired leave two.
                    Dim taken As CacheItem = Nothing
                    ' AndAlso avoids reading taken when TryTake returns False.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                'NOTE: if maxRows is TRUE (db record denotes too many rows to cache so, even though there are no params currently
                'specified, cache is TreeBranch only) for this list then we want to find the most recent item that corresponds to 
                'the breadcrumb trail (TreeBranch) (save pulling all rows from db) 
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' Items are scanned newest expiry first. A truncated item is only reused when
                    ' ExactMatch holds for its ID and the request, because its capped rows may not
                    ' include the requested one.
                    If cachedItem.IsMaxRows Then
                        If ExactMatch(cachedItem.ImprovementTypeID, ImprovementTypeID) Then
                            currentItem = cachedItem
                            Exit For
                        End If
                    Else
                        'Fall back to the first item found that relates to this call (or at least most recently viewed TreeBranch path).
                        'Note that these may still require an ImprovementTypeID filter applied
                        If cachedItem.ImprovementTypeID Is Nothing OrElse ExactMatch(cachedItem.ImprovementTypeID, ImprovementTypeID) Then
                            ' An untruncated item stored with a null ID covers every row, so any
                            ' request can reuse it and filter later. Example: a cached table with
                            ' IDs 4, 5 and 6 serves a request for 6.
                            currentItem = cachedItem
                            Exit For
                        End If
                    End If
                Next

                ' MasterData stays Nothing only when the search found nothing, because cached
                ' items always have MasterData before they are added.
                If currentItem.MasterData Is Nothing Then

                    ' These ticks become the key that CacheExists matches against.
                    currentItem.CacheItemID = DateTime.Now.Ticks
                    currentItem.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetImprovementType)
                    currentItem.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetImprovementType)
                    ' The row count after the fill is compared against this cap.
                    currentItem.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetImprovementType)

                    Dim connection As New Connection
                    Dim command As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim data As New DataTable

                    Dim queryStartTicks As Long = DateTime.Now.Ticks

                    ' Every read of SQLParameters returns a newly built list, so the stored list
                    ' and the command's list are different lists.
                    currentItem.Parameters = currentItem.SQLParameters

                    Try
                        ShowDALHourGlass?.Invoke()
                        ' Turns a failed open into an exception carrying the connection's error
                        ' text, which the general catch then reports.
                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)
                        command = New SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = currentItem.QueryTimeout, .CommandText = currentItem.ProcName}
                        command.Parameters.AddRange(currentItem.SQLParameters.ToArray)
                        adapter.SelectCommand = command
                        data.BeginLoadData()
                        adapter.Fill(data)
                        data.EndLoadData()
                        Dim actualRowsFound = data.Rows.Count
                        'NOTE: If the number of rows found is deemed too many, then restrict the datatable rows collection down to a max compatible with the 
                        'caching of only the TreeBranch property. At the same time, note that IsMaxRows is true.
                        If actualRowsFound > currentItem.MaxRows Then
                            ' Example: with MaxRows 100 and 250 rows, the first 100 are kept and
                            ' the item is flagged. A MaxRows of 0 makes Take empty, so
                            ' CopyToDataTable throws into the general catch.
                            currentItem.IsMaxRows = True
                            data = data.AsEnumerable.Take(currentItem.MaxRows).CopyToDataTable
                        End If
                        currentItem.MasterData = data
                        ' Caching happens before Finalise.
                        CacheItemList.Add(currentItem)
                        currentItem.Finalise(currentUserComposite, queryStartTicks)
                    Catch ex As SqlException
                        ' This catch must stay ahead of the general one, since SqlException is a
                        ' subclass of Exception.
                        currentItem.Finalise(currentUserComposite, queryStartTicks, Nothing, Nothing, ex)
                    Catch ex As Exception
                        currentItem.Finalise(currentUserComposite, queryStartTicks, Nothing, ex, Nothing)
                    Finally
                        ' Runs after both success and failure, closing and disposing the
                        ' connection and adapter.
                        If connection IsNot Nothing Then connection.CloseConn()
                        connection.Dispose()
                        adapter.Dispose()
                    End Try

                    ' Failure returns the working item directly, skipping the filter and the
                    ' max-rows callback.
                    If currentItem.Success = False Then Return currentItem

                End If

                ' Called for both reused and newly truncated items, and receives the cached item
                ' rather than the filtered copy.
                If currentItem.IsMaxRows Then HandleDALIsMaxRows?.Invoke(currentItem)

                ' Callers always receive a separate copy, so edits to it do not reach the cache.
                Return currentItem.ApplyLinq(ImprovementTypeID)

            Finally
                ' Being in the outer Finally, this also runs on the early returns that never
                ' showed the hourglass.
                HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

    Public Class CacheExpiry

    End Class

    ''' <summary>
    ''' Carries the ID used as both the stored procedure parameter and the row filter.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem


        Public Property ImprovementTypeID As Integer?


        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' Builds a new single-parameter list on each read, and a null ImprovementTypeID is
                ' passed through to CreateParameter.
                Return New List(Of SqlParameter) From {CreateParameter("ImprovementTypeID", SqlDbType.Int, ParameterDirection.Input, ImprovementTypeID)}
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                ' Mirrors SQLParameters, so it always has one entry.
                Dim params As New List(Of SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ImprovementTypeID As Integer?)
            Me.ImprovementTypeID = ImprovementTypeID
        End Sub

        Public Function ApplyLinq(ImprovementTypeID As Integer?) As CacheItem

            ' Starts from this item's ID, then the With block sets the requested one, so the copy
            ' reflects its own filter; MasterData is filled in below.
            Dim retVal As New CacheItem(Me.ImprovementTypeID) With {.ImprovementTypeID = ImprovementTypeID,
                    .CacheItemID = Me.CacheItemID, .CacheExpiryMins = Me.CacheExpiryMins, .ExpiryDateTime = Me.ExpiryDateTime,
                    .ProcName = Me.ProcName, .RootName = Me.RootName, .RootDisplayName = Me.RootDisplayName, .IsMaxRows = Me.IsMaxRows}

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                Dim filteredRows As IEnumerable(Of DataRow)

                Try
                    ' A null requested ID keeps all rows; otherwise only rows whose
                    ' IMPROVEMENTTYPEID equals it are kept. The query is evaluated when it is
                    ' counted and copied.
                    filteredRows = From row In MasterData
                                   Where If(retVal.ImprovementTypeID Is Nothing, True,
                                      If(retVal.ImprovementTypeID Is Nothing, False, row.Field(Of Integer?)(Fields.IMPROVEMENTTYPEID) = retVal.ImprovementTypeID))
                                   Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for ImprovementType", ex)
                End Try

                ' An empty match would make CopyToDataTable throw, so a schema-only Clone is
                ' returned instead. Example: requesting 8 from rows 4, 5 and 6 gives an empty
                ' table with the same columns.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    retVal.MasterData = filteredRows.CopyToDataTable
                Else
                    retVal.MasterData = Me.MasterData.Clone
                End If

            Else
                ' Copy duplicates the schema and rows, keeping the cached table private.
                retVal.MasterData = Me.MasterData.Copy
            End If

            Return retVal

        End Function

    End Class

    ''' <summary>
    ''' Names of the result columns; only the ID column is used for filtering here.
    ''' </summary>
    Public Module Fields
        Public IMPROVEMENTTYPEID As String = "IMPROVEMENTTYPEID"
        Public IMPROVEMENTTYPENAME As String = "IMPROVEMENTTYPENAME"
        Public ISOTHER As String = "ISOTHER"
    End Module

End Namespace
