' Fetches Form5471FiledType rows with the usp_GetForm5471FiledType stored procedure and caches
' them in memory within each API instance. API.Get resolves a composite user name from WebUID when
' one is supplied. It then sweeps out expired entries and searches the remaining ones for data
' that covers the requested FiledTypeID. A database query runs only when nothing fits, and its
' rows are capped and stored as a new entry. The selected entry is then passed through
' CacheItem.ApplyLinq, which builds a separate filtered item, so successful callers receive a copy
' of the cached data.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.Form5471FiledType

    Public Class API

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' Per-instance cache. The default BlockingCollection is backed by a ConcurrentQueue, whose
        ''' first-in, first-out order lets the expiry sweep in Get cycle through each entry once.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Form5471FiledType"

        ''' <summary>
        ''' Yields True only when exactly one entry has the given CacheItemID; new entries get that
        ''' ID from DateTime.Now.Ticks.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get

                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1

            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        ''' <summary>
        ''' Gives rows for one FiledTypeID, or every row when the ID is Nothing. Under
        ''' RENNONOR.IsRowSecurity a missing WebUID ends the call immediately, with no data and no
        ''' cache or database access. Database errors are recorded on the returned item through
        ''' Finalise rather than thrown.
        ''' </summary>
        Public Shadows Function [Get](Optional FiledTypeID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            ' Empty request entry. It is swapped for a matching cached entry if one is found;
            ' otherwise it is filled and cached.
            Dim cacheEntry As New CacheItem(FiledTypeID) With {
                .ProcName = "usp_GetForm5471FiledType",
                .RootName = "Form5471FiledType",
                .RootDisplayName = "Form5471FiledType"
            }

            Dim compositeUserName As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    cacheEntry.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return cacheEntry
                End If


                If WebUID.HasValue Then

                    ' A failed user lookup stops the call with its ExtendedErrorMessage before the
                    ' cache is touched.
                    Dim aspCacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                    If Not aspCacheItem.Success Then
                        cacheEntry.Finalise(compositeUserName, Nothing, aspCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return cacheEntry
                    End If
                    ' Only the first row is read; the composite user name goes into every later
                    ' Finalise call.
                    compositeUserName = aspCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

                End If


                ' remove expired cache
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' The loop count is fixed at the start, so every current entry is dequeued
                    ' once. Entries not yet past ExpiryDateTime are enqueued again, and expired
                    ' ones are dropped.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' lookup the cache record we want
                For Each selected As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A truncated entry may lack the wanted row, so it is reused only when the IDs
                    ' match exactly.
                    If selected.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(selected.FiledTypeID, FiledTypeID) Then
                            cacheEntry = selected
                            Exit For
                        End If
                    Else
                        ' An uncapped entry fetched without an ID contains every row and so can
                        ' serve any ID. For example, it answers a request for ID 4, while an entry
                        ' fetched for ID 2 cannot. Entries are searched from the latest expiry
                        ' down.
                        If Not selected.FiledTypeID.HasValue OrElse GeneralHelpers.ExactMatch(selected.FiledTypeID, FiledTypeID) Then
                            cacheEntry = selected
                            Exit For
                        End If
                    End If

                Next

                ' Nothing here means the search found no usable entry, so the database is queried.
                If cacheEntry.MasterData Is Nothing Then

                    ' preprare the cacheItem
                    cacheEntry.CacheItemID = DateTime.Now.Ticks
                    ' Per-procedure timeout, cache lifetime in minutes and row cap come from
                    ' RENNONOR.DataLayer.
                    cacheEntry.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetForm5471FiledType)
                    cacheEntry.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetForm5471FiledType)
                    cacheEntry.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetForm5471FiledType)

                    ' make the db call
                    Using oConn As New Framework.Connection,
                          oDTA As New SqlDataAdapter

                        Dim cmd As SqlCommand
                        Dim moData As New DataTable

                        Dim cacheData As DataTable

                        Dim timer As Long = DateTime.Now.Ticks

                        ' SQLParameters creates new parameter objects on every read, so the list
                        ' stored on the entry is distinct from those attached to the command.
                        cacheEntry.Parameters = cacheEntry.SQLParameters

                        Try

                            ' The call is skipped when no handler is set. The hide call in the
                            ' outer Finally fires on all exits, including early returns and cache
                            ' hits.
                            RENNONOR.ShowDALHourGlass?.Invoke()

                            If oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                                cmd = New SqlCommand With {
                                    .Connection = oConn.Conn,
                                    .CommandType = CommandType.StoredProcedure,
                                    .CommandTimeout = cacheEntry.QueryTimeout,
                                    .CommandText = cacheEntry.ProcName
                                }

                                cmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)

                                oDTA.SelectCommand = cmd

                                moData.BeginLoadData()
                                oDTA.Fill(moData)
                                moData.EndLoadData()

                                ' A MaxRows with no value makes the comparison Nothing, which If
                                ' treats as False, so no cap applies. Example: MaxRows 100 with
                                ' 130 rows sets IsMaxRows and keeps the first 100 rows.
                                If moData.Rows.Count > cacheEntry.MaxRows Then
                                    cacheEntry.IsMaxRows = True
                                    cacheData = moData.AsEnumerable.Take(cacheEntry.MaxRows.Value).CopyToDataTable
                                Else
                                    cacheData = moData
                                End If
                                cacheEntry.MasterData = cacheData


                                ' Only a fully filled entry is cached. If opening or filling
                                ' throws, the entry is never added, and a later call queries
                                ' again.
                                CacheItemList.Add(cacheEntry)

                                cacheEntry.Finalise(compositeUserName,
                                                    timer,
                                                    Nothing,
                                                    Nothing,
                                                    Nothing,
                                                    False)

                            Else
                                ' Converts a failed open into an exception, so the general handler
                                ' records oConn.ConnectionError.
                                Throw New Exception(oConn.ConnectionError)
                            End If


                        Catch sqlEx As SqlException

                            ' SqlException and other exceptions are passed in different Finalise
                            ' arguments, and none propagates.
                            cacheEntry.Finalise(compositeUserName,
                                                timer,
                                                Nothing,
                                                Nothing,
                                                sqlEx,
                                                False)

                        Catch ex As Exception

                            cacheEntry.Finalise(compositeUserName,
                                                timer,
                                                Nothing,
                                                ex,
                                                Nothing,
                                                False)

                        Finally
                            ' Runs whether the query succeeded or failed, ahead of the Using
                            ' disposal.
                            oConn.CloseConn()
                        End Try

                    End Using

                    ' On failure the entry is returned as Finalise left it, without the row-cap
                    ' handler or filtering.
                    If Not cacheEntry.Success Then
                        Return cacheEntry
                    End If

                End If

                ' The handler sees the unfiltered cached entry on both cache hits and new fetches.
                If cacheEntry.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheEntry)
                End If

                ' A filtered copy is returned, so the cached table is left as it was for later
                ' requests.
                Return cacheEntry.ApplyLinq(FiledTypeID:=FiledTypeID)

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function


    End Class
    Public Class CacheExpiry

    End Class

    ''' <summary>
    ''' One cached fetch, identified by the nullable FiledTypeID used for it; data, expiry and
    ''' result members are inherited from Framework.CacheItem.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property FiledTypeID As Integer?

        ''' <summary>
        ''' Each read returns a new list with a single Int input parameter holding FiledTypeID, even
        ''' when it is Nothing.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    DAL.Helpers.ParameterHelper.CreateParameter("FiledTypeID", SqlDbType.Int, ParameterDirection.Input, FiledTypeID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Copies SQLParameters into a new list; ApplyLinq checks its count before filtering.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get

                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)

                Return parameters
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(FiledTypeID As Integer?)
            MyBase.New()
            Me.FiledTypeID = FiledTypeID
        End Sub


        ''' <summary>
        ''' Builds a new item that carries the cached entry's metadata and the requested ID, with a
        ''' table limited to the matching rows.
        ''' </summary>
        Public Shadows Function ApplyLinq(FiledTypeID As Integer?) As CacheItem

            ' Created with the cached ID, which the initializer then replaces with the requested
            ' ID, so the result reflects the request.
            Dim newItem As New CacheItem(Me.FiledTypeID) With {
                .FiledTypeID = FiledTypeID,
                .CacheItemID = Me.CacheItemID,
                .CacheExpiryMins = Me.CacheExpiryMins,
                .ExpiryDateTime = Me.ExpiryDateTime,
                .ProcName = Me.ProcName,
                .RootName = Me.RootName,
                .RootDisplayName = Me.RootDisplayName,
                .IsMaxRows = Me.IsMaxRows
            }

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                Dim rowData As IEnumerable(Of DataRow)

                Try

                    ' With no requested ID, every row passes; otherwise only rows whose
                    ' FILEDTYPEID column equals the request pass. Example: for cached IDs 1, 2 and
                    ' 5, a request for 5 returns one row.
                    rowData = Me.MasterData.AsEnumerable.Where(Function(row) If(newItem.FiledTypeID Is Nothing, True, If(newItem.FiledTypeID Is Nothing, False, row.Field(Of Integer?)(Fields.FILEDTYPEID) = newItem.FiledTypeID)))

                Catch ex As Exception
                    Throw New Exception($"Linq filtering exception for Form5471FiledType", ex)
                End Try

                If rowData IsNot Nothing AndAlso rowData.Count > 0 Then
                    ' CopyToDataTable makes a new table, so changes by the caller leave the cached
                    ' MasterData untouched.
                    newItem.MasterData = rowData.CopyToDataTable
                Else
                    ' When nothing matches, Clone returns the same columns with no rows, so the
                    ' caller still gets a usable empty table.
                    newItem.MasterData = Me.MasterData.Clone
                End If

            Else

                newItem.MasterData = Me.MasterData.Copy

            End If


            Return newItem

        End Function

    End Class

End Namespace
