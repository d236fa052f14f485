' Serves the rows of a stored procedure that takes no parameters, reusing a cached result until it
' expires. API keeps a thread-safe collection of CacheItem entries. Each Get call first drops
' expired entries and reuses the newest survivor. If none survives, it runs the procedure, trims
' the result to MaxRows, adds the item to the cache and finalises it. CacheItem supplies the empty
' parameter list, and Fields names the result columns.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ParentUserGroup

    Public Class API

        ''' <summary>
        ''' Used only to open the database connection when Get has to load fresh data.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by every Get call on this instance, and the BlockingCollection makes TryTake and
        ''' Add safe across threads. Entries are added only after a fill completes.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ParentUserGroup"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Indexed as api(id), this is True only when exactly one cached entry has that ID. Zero
        ''' matches or two or more give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get]() As CacheItem

            ' Starts as a new item whose MasterData is Nothing. It is replaced if a cached entry
            ' survives the purge, and a MasterData that is still Nothing is what triggers the
            ' database load below.
            Dim ParentUserGroup As New CacheItem
            ParentUserGroup.ProcName = "usp_GetParentUserGroup"
            ParentUserGroup.RootName = "ParentUserGroup"
            ParentUserGroup.RootDisplayName = "ParentUserGroup"
            ' Nothing is ever assigned to this here, so Finalise always receives Nothing as the
            ' key.
            Dim CacheKey As String = Nothing

            Dim DBConn As Connection
            Dim Command As SqlCommand
            Dim Adapter As New SqlDataAdapter
            Dim Data As New DataTable

            ' Recorded before any cache check, so a call served from the cache also counts as
            ' activity.
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                'Load the data if its not in the cache or if its expired
                For n = 1 To CacheItemList.Count
                    ' VB evaluates the loop bound once, and the default backing queue hands back
                    ' entries in FIFO order, so each entry is taken once and only unexpired ones
                    ' are re-added. For example, 3 entries with one expired leave 2.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' With no filter values, any unexpired entry will serve, so the one that expires
                ' last is chosen.
                For Each item As CacheItem In (From ci As CacheItem In CacheItemList Order By ci.ExpiryDateTime Descending)
                    ParentUserGroup = item
                    Exit For
                Next

                If ParentUserGroup.MasterData Is Nothing Then

                    ' The ID is the creation time in 100-nanosecond ticks, which is the value the
                    ' CacheExists indexer looks up.
                    ParentUserGroup.CacheItemID = Date.Now.Ticks
                    ParentUserGroup.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetParentUserGroup)
                    ParentUserGroup.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetParentUserGroup)
                    ParentUserGroup.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetParentUserGroup)

                    DBConn = New Connection
                    Data = New DataTable
                    Adapter = New SqlDataAdapter
                    Dim Start As Long = Date.Now.Ticks

                    'Get the parameter list
                    ParentUserGroup.Parameters = ParentUserGroup.SQLParameters

                    Try

                        ' The callbacks are optional, and ?.Invoke skips them when they are
                        ' Nothing. The matching hide call sits in the outer Finally, so it runs on
                        ' every exit path, including cache hits.
                        RENNONOR.ShowDALHourGlass?.Invoke

                        'Open a connection to the database and set the command object
                        If Not DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' A failed open becomes an exception, so it reaches the general Catch
                            ' below and is passed to Finalise.
                            Throw New Exception(DBConn.ConnectionError)
                        End If

                        Command = New SqlCommand With {
                            .Connection = DBConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = ParentUserGroup.QueryTimeout,
                            .CommandText = ParentUserGroup.ProcName
                            }
                        Command.Parameters.AddRange(ParentUserGroup.SQLParameters.ToArray)
                        Adapter.SelectCommand = Command

                        'Execute the procedure against the database
                        Data.BeginLoadData()
                        ' BeginLoadData suspends notifications and constraint checks during the
                        ' fill, and EndLoadData restores them.
                        Adapter.Fill(Data)
                        Data.EndLoadData()

                        'Is the data table received too large
                        If Data.Rows.Count > ParentUserGroup.MaxRows Then
                            ParentUserGroup.IsMaxRows = True
                            ' For example, with MaxRows 500 and 620 rows returned, the first 500
                            ' rows are kept and IsMaxRows is set, so the handler further down is
                            ' called.
                            Data = (From row As DataRow In Data Take ParentUserGroup.MaxRows).CopyToDataTable
                        End If

                        'Add data to the cache item
                        ParentUserGroup.MasterData = Data

                        'Add the data to the cache
                        CacheItemList.Add(ParentUserGroup)

                        'Finalise the data object
                        ParentUserGroup.Finalise(CacheKey, Start)

                    Catch ex As SqlException
                        ' A SqlException goes in Finalise's fifth argument and any other exception
                        ' goes in its fourth. Either way, no Add has happened for this item, so a
                        ' failed load is not cached.
                        ParentUserGroup.Finalise(CacheKey, Start,,, ex)

                    Catch ex As Exception
                        ParentUserGroup.Finalise(CacheKey, Start,, ex)

                    Finally
                        If DBConn IsNot Nothing Then
                            DBConn.CloseConn()
                        End If
                        DBConn.Dispose()
                        Adapter.Dispose()
                    End Try

                    'If the data was received without exception then continue
                    If ParentUserGroup.Success = False Then
                        ' A failed load is returned at once, without the max-rows handler.
                        Return ParentUserGroup
                    End If

                End If

                ' This also runs on cache hits, so the handler fires every time a truncated entry
                ' is served.
                If ParentUserGroup.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ParentUserGroup)

                Return ParentUserGroup

            Finally
                RENNONOR.HideDALHourGlass?.Invoke
            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem : Inherits TELRAREL.Common.DAL.Framework.CacheItem

        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                ' The procedure takes no inputs, so each access returns a new empty list.
                Return New List(Of SqlParameter) From {
                }
            End Get
        End Property

        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                ' Returns a new list holding the same parameters as SQLParameters.
                Dim filters As New List(Of SqlParameter)
                filters.AddRange(SQLParameters)
                Return filters
            End Get
        End Property

    End Class

    Public Module Fields

        ''' <summary>
        ''' Column names in the procedure's result set.
        ''' </summary>
        Public PARENTUSERGROUPID As String = "PARENTUSERGROUPID"
        Public PARENTUSERGROUPNAME As String = "PARENTUSERGROUPNAME"

    End Module

End Namespace
