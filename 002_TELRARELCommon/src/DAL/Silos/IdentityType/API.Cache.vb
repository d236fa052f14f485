' Serves IdentityType rows from the usp_GetIdentityType stored procedure through an in-memory
' cache kept by each API instance. Get checks row security and the optional user, drops expired
' cache items, and then looks for a cached item it can reuse. If it finds none, it loads the rows,
' cuts them to the configured MaxRows and caches the new item. The caller always gets a filtered
' copy made by CacheItem.ApplyLinq, never the cached table itself. CacheItem holds the ID that
' serves as both the procedure parameter and the row filter, and Fields names the result columns.
Imports System.ComponentModel
Imports System.Linq
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace DAL.Silos.IdentityType
    ''' <summary>
    ''' Each instance keeps its own cache list, so items loaded through one API object are not
    ''' visible to another; the constructor's credentials are used for every database load.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Get takes every item out and re-adds the unexpired ones on each call, so the order
        ''' inside the collection keeps changing.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "IdentityType"

        ''' <summary>
        ''' True only when exactly one cached item has this CacheItemID; no match and duplicate IDs
        ''' both give False.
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
        ''' A null IdentityTypeID asks for every row, and a null WebUID skips the user lookup unless
        ''' row security blocks the call. Early exits and failed loads return the unfiltered working
        ''' item; success returns a new object from ApplyLinq.
        ''' </summary>
        Public Function [Get](Optional IdentityTypeID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            ' This empty item for the requested ID is kept only when no cached item is picked
            ' below.
            Dim currentItem As New CacheItem(IdentityTypeID) With {.ProcName = "usp_GetIdentityType", .RootName = "IdentityType", .RootDisplayName = "IdentityType"}
            Dim currentUserComposite As String = Nothing

            LastActivityDateTime = DateTime.Now

            Try

                'NOTE: Currently, if row security for this table is ON then only return data if the WebUID value is passed

                If IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ' Returns before any cache or database work, so while row security is on, a
                    ' call without WebUID gets an item with no MasterData.
                    currentItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return currentItem
                End If

                If WebUID IsNot Nothing Then
                    Dim userResult = DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not userResult.Success Then
                        currentItem.Finalise(currentUserComposite, Nothing, userResult.ExtendedErrorMessage)
                        Return currentItem
                    End If
                    ' Reads the first row of the user result, so a successful lookup is expected
                    ' to return at least one row.
                    currentUserComposite = userResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                'Clear any expired cache items
                For n = 1 To CacheItemList.Count
                    ' The loop bound is read once. With the default queue-backed collection, each
                    ' pass takes an item from the front and puts it back at the end only if it has
                    ' not expired, so every item present at the start is checked once. Example:
                    ' three items with one expired leave two.
                    Dim taken As CacheItem = Nothing
                    ' AndAlso keeps taken from being read when TryTake finds nothing.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                'NOTE: if maxRows is TRUE (db record denotes too many rows to cache so, even though there are no params currently
                'specified, cache is TreeBranch only) for this list then we want to find the most recent item that corresponds to 
                'the breadcrumb trail (TreeBranch) (save pulling all rows from db) 
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' The newest expiry is checked first. A truncated item is reused only when
                    ' ExactMatch holds between its stored ID and the requested one, because its
                    ' rows may not include the requested one.
                    If cachedItem.IsMaxRows Then
                        If ExactMatch(cachedItem.IdentityTypeID, IdentityTypeID) Then
                            currentItem = cachedItem
                            Exit For
                        End If
                    Else
                        'Fall back to the first item found that relates to this call (or at least most recently viewed TreeBranch path).
                        'Note that these may still require an IdentityTypeID filter applied
                        If cachedItem.IdentityTypeID Is Nothing OrElse ExactMatch(cachedItem.IdentityTypeID, IdentityTypeID) Then
                            ' An untruncated item loaded with a null ID holds the full result, so
                            ' it can serve any requested ID and ApplyLinq narrows it afterwards.
                            ' Example: a cached table with rows for IDs 1, 2 and 3 serves a
                            ' request for 2.
                            currentItem = cachedItem
                            Exit For
                        End If
                    End If
                Next

                ' MasterData is still Nothing only when no cached item was picked, because items
                ' enter the list only after their MasterData is set.
                If currentItem.MasterData Is Nothing Then

                    ' The load time in ticks becomes the identity that CacheExists looks up.
                    currentItem.CacheItemID = DateTime.Now.Ticks
                    currentItem.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetIdentityType)
                    currentItem.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetIdentityType)
                    currentItem.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetIdentityType)

                    Dim connection As New Connection
                    Dim command As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim data As New DataTable

                    Dim queryStartTicks As Long = DateTime.Now.Ticks

                    ' SQLParameters builds a new list on each read, so the list kept in Parameters
                    ' and the one added to the command below are separate lists.
                    currentItem.Parameters = currentItem.SQLParameters

                    Try
                        ShowDALHourGlass?.Invoke()
                        ' A failed open is turned into an exception, so it is reported through the
                        ' general catch with the connection's error text.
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
                            ' Example: with MaxRows 500 and 1,200 rows returned, the first 500 are
                            ' kept and the item is flagged. With MaxRows 0, Take yields nothing
                            ' and CopyToDataTable throws, which the general catch reports.
                            currentItem.IsMaxRows = True
                            data = data.AsEnumerable.Take(currentItem.MaxRows).CopyToDataTable
                        End If
                        currentItem.MasterData = data
                        ' The item is cached before Finalise runs.
                        CacheItemList.Add(currentItem)
                        currentItem.Finalise(currentUserComposite, queryStartTicks)
                    Catch ex As SqlException
                        ' SqlException is caught first because it derives from Exception; in the
                        ' other order, database errors would go to the general branch.
                        currentItem.Finalise(currentUserComposite, queryStartTicks, Nothing, Nothing, ex)
                    Catch ex As Exception
                        currentItem.Finalise(currentUserComposite, queryStartTicks, Nothing, ex, Nothing)
                    Finally
                        If connection IsNot Nothing Then connection.CloseConn()
                        connection.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed load returns early, without filtering and without the max-rows
                    ' callback.
                    If currentItem.Success = False Then Return currentItem

                End If

                ' Fires for cached and freshly truncated items alike, and passes the cached item
                ' rather than the filtered copy.
                If currentItem.IsMaxRows Then HandleDALIsMaxRows?.Invoke(currentItem)

                Return currentItem.ApplyLinq(IdentityTypeID)

            Finally
                ' This sits in the outer Finally, so it runs on every exit from Get, including
                ' early returns where the show call never ran.
                HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

    Public Class CacheExpiry

    End Class

    ''' <summary>
    ''' Adds the ID that drives both the stored procedure parameter and the row filter.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem


        Public Property IdentityTypeID As Integer?


        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' Each read creates a new one-element list, and a null IdentityTypeID is handed to
                ' CreateParameter as the value.
                Return New List(Of SqlParameter) From {CreateParameter("IdentityTypeID", SqlDbType.Int, ParameterDirection.Input, IdentityTypeID)}
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(IdentityTypeID As Integer?)
            Me.IdentityTypeID = IdentityTypeID
        End Sub

        Public Function ApplyLinq(IdentityTypeID As Integer?) As CacheItem

            ' Built with this item's ID, which the With block then replaces with the requested
            ' one, so the copy records the filter it was made for; MasterData is set below.
            Dim retVal As New CacheItem(Me.IdentityTypeID) With {.IdentityTypeID = IdentityTypeID,
                    .CacheItemID = Me.CacheItemID, .CacheExpiryMins = Me.CacheExpiryMins, .ExpiryDateTime = Me.ExpiryDateTime,
                    .ProcName = Me.ProcName, .RootName = Me.RootName, .RootDisplayName = Me.RootDisplayName, .IsMaxRows = Me.IsMaxRows}

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                Dim filteredRows As IEnumerable(Of DataRow)

                Try
                    ' A null requested ID keeps every row; otherwise only rows whose
                    ' IDENTITYTYPEID equals it are kept. The query runs when it is counted and
                    ' copied below.
                    filteredRows = From row In MasterData
                                   Where If(retVal.IdentityTypeID Is Nothing, True,
                                      If(retVal.IdentityTypeID Is Nothing, False, row.Field(Of Integer?)(Fields.IDENTITYTYPEID) = retVal.IdentityTypeID))
                                   Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for IdentityType", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when nothing matches, a
                ' schema-only Clone is used instead. Example: asking for ID 9 from rows for 1, 2
                ' and 3 returns an empty table with the same columns.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    retVal.MasterData = filteredRows.CopyToDataTable
                Else
                    retVal.MasterData = Me.MasterData.Clone
                End If

            Else
                ' Copy duplicates both the schema and the rows, so the cached table is still never
                ' handed out.
                retVal.MasterData = Me.MasterData.Copy
            End If

            Return retVal

        End Function

    End Class

    ''' <summary>
    ''' These are the result column names; ApplyLinq filters on the ID column.
    ''' </summary>
    Public Module Fields
        Public IDENTITYTYPEID As String = "IDENTITYTYPEID"
        Public IDENTITYTYPENAME As String = "IDENTITYTYPENAME"
        Public ISNOIDENTIFICATION As String = "ISNOIDENTIFICATION"
    End Module

End Namespace
