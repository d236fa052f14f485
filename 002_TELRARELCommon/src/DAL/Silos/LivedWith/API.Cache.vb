' Serves LivedWith rows from an in-memory cache held by each API instance, falling back to the
' usp_GetLivedWith stored procedure. A Get call checks row security and resolves the caller's
' composite username. It then purges expired entries and searches the remaining ones for a usable
' match. On a miss it queries the database, caps the row count, stores the result as a new entry
' and finalises it. A successful call returns CacheItem.ApplyLinq's filtered copy, so the cached
' DataTable is never handed to callers.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.LivedWith
	''' <summary>
	''' Obtains SQL data and places in the cache
	'''  </summary>
    Public Class API

		''' <summary>
		''' Read on every cache miss to open the database connection.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' One list per API instance that all Get calls share. Its default queue store lets the
        ''' expiry pass rotate entries from the front to the back.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        ''' <summary>
        ''' The cache name should match the name of the API class
        ''' </summary>
        ''' <returns></returns>
        Friend Property CacheName() As String = "LivedWith"

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' Check the cache to see whether the item/s exist.
		''' </summary>
		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' Matches the tick-based IDs assigned on a miss; it is true only when exactly one
				' entry has the given ID.
				Return (From item In CacheItemList
						Where item.CacheItemID = id
					).Count = 1
			End Get
		End Property

        ''' <summary>
        ''' A Nothing LivedWithID asks for every row; WebUID identifies the caller for row security
        ''' and the username passed to Finalise.
        ''' </summary>
        Public Function [Get](Optional ByVal LivedWithID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem

            ' Becomes the new cache entry on a miss, or is swapped for the matching cached entry
            ' on a hit.
            Dim Item As New CacheItem(LivedWithID), CompositeUsername As String = Nothing

            With Item
                .ProcName = "usp_GetLivedWith"
                .RootName = "LivedWith"
                .RootDisplayName = "LivedWith"
            End With

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' Row security without a WebUID ends the call here, before any cache or database
                ' work.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    Item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return Item
                End If

				If WebUID.HasValue Then
                    Dim CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not CacheItem.Success Then
                        Item.Finalise(CompositeUsername, Nothing, CacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return Item
                    Else
                        ' Takes the username from the first returned row, so a successful lookup
                        ' needs at least one row.
                        CompositeUsername = CacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    End If
                End If

				'Remove expired records
                ' An entry counts as expired once its ExpiryDateTime is at or before now.
                For n = 1 To CacheItemList.Count
                    ' The count is fixed before the loop, so each starting entry is dequeued once
                    ' and re-queued only while its expiry is still ahead.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Checked in order of latest expiry first. A capped entry is reused only for an
                ' identical ID, because rows beyond the cap are missing. An uncapped entry with no
                ' ID answers any request; asking for ID 2 reuses it and ApplyLinq keeps just row
                ' 2.
                For Each CachedItem As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

                    If CachedItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(CachedItem.LivedWithID, LivedWithID) Then
                            Item = CachedItem
                            Exit For
                        End If
                        Continue For
                    End If

                    If Not CachedItem.LivedWithID.HasValue OrElse
                     GeneralHelpers.ExactMatch(CachedItem.LivedWithID, LivedWithID) Then
                        Item = CachedItem
                        Exit For
                    End If
                Next

                'SQL DB
                If Item.MasterData Is Nothing Then

                    ' Gives the new entry the ID that CacheExists searches for.
                    Item.CacheItemID = Date.Now.Ticks
                    Item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetLivedWith)
                    Item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetLivedWith)
                    Item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetLivedWith)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim datatable As New DataTable
                    Dim SQLStartTime = Date.Now.Ticks
                    ' Stored separately from the command's parameters, because each SQLParameters
                    ' read creates new objects and an SqlParameter cannot sit in two collections.
                    Item.Parameters = Item.SQLParameters

                    Try
                        ' Paired with the hide call in the outer Finally, which runs even when
                        ' this line is never reached.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' Connection failure is rethrown as a general exception with the
                        ' connection's error text.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        cmd = New SqlCommand()
                        cmd.Connection = conn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = Item.QueryTimeout
                        cmd.CommandText = Item.ProcName
                        cmd.Parameters.AddRange(Item.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd
                        ' Load mode pauses notifications, index upkeep and constraints during
                        ' Fill.
                        datatable.BeginLoadData()
                        adapter.Fill(datatable)
                        datatable.EndLoadData()

                        ' A Nothing MaxRows makes this comparison Nothing, so no rows are dropped.
                        ' With a cap of 50 and 80 rows, 50 are kept and IsMaxRows is set.
                        If datatable.Rows.Count > Item.MaxRows Then
                            Item.IsMaxRows = True
                            datatable = datatable.AsEnumerable().Take(Item.MaxRows.Value).CopyToDataTable()
                        End If

                        Item.MasterData = datatable

                        ' Reached only after a successful load, so a failed query adds nothing to
                        ' the cache.
                        CacheItemList.Add(Item)

                        Item.Finalise(CompositeUsername, SQLStartTime, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlException
                        Item.Finalise(CompositeUsername, SQLStartTime, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        Item.Finalise(CompositeUsername, SQLStartTime, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' Failure skips the row-cap handler and ApplyLinq.
                    If Not Item.Success Then
                        Return Item
                    End If

                End If

                ' Raised for capped entries whether they came from the cache or from the database.
                If Item.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(Item)
                End If

                ' Returns a new item with its own DataTable, filtered to the requested ID.
                Return Item.ApplyLinq(LivedWithID)

            Finally
                ' Runs on every exit from Get, including early returns and exceptions.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

	End Class
End Namespace
