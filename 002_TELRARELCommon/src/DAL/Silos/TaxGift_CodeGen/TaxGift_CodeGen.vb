' Serves TaxGift_CodeGen rows per TaxReturnID through a cache. API.Get drops expired items from
' CacheItemList and reuses the newest cached item with the same TaxReturnID; failing that, it runs
' usp_GetTaxGift_CodeGen and caches the result. The item Get ends up with then goes to
' CacheItem.ApplyLinq, which applies the IsFromCorp, IsFromPerson and TSJTypeID filters in memory
' on a new table, so one database result serves every filter combination for that return. A result
' over the configured row limit is cut and flagged IsMaxRows, and that flag fires the
' HandleDALIsMaxRows callback on each later read of the item.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports Microsoft.Data


Namespace DAL.Silos.TaxGift_CodeGen


    #Region "API"

    ''' <summary>
    ''' api access to TaxGift_CodeGen data cache
    ''' </summary>
    ''' <remarks></remarks>
    Public Class API

        ''' <summary>
        ''' Supplies the server, database, user name and password for every connection Get opens.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxGift_CodeGen"

        ''' <summary>
        ''' indicates when requested data is still in the cache
        ''' </summary>
        ''' <param name="id"></param>
        ''' <returns>Returns whether cache is currently valid</returns>
        ''' <remarks></remarks>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get

                ' True only when exactly one cached item carries this ID; no match, or two items
                ' with the same ID, give False.
                Return (From item In CacheItemList
                                                      Where item.CacheItemID = id).Count = 1

            End Get
        End Property

        ''' <summary>
        ''' constructor for api
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        ''' <summary>
        ''' Get TaxGift_CodeGen list
        ''' </summary>
        ''' <remarks>
        ''' returns records for TaxGift_CodeGen filtered by the given parameters
        ''' </remarks>
        Public Function [Get](
                           Optional ByVal IsFromCorp As Boolean = False,
                           Optional ByVal IsFromPerson As Boolean = False,
                           Optional ByVal TaxReturnID As Integer? = Nothing,
                           Optional ByVal TSJTypeID As Integer? = Nothing
                          ) As CacheItem

            ' Starts as an empty item keyed by TaxReturnID; a cache hit replaces it, and a miss
            ' fills it from the database.
            Dim newCacheItem As New CacheItem(TaxReturnID) With {
                    .ProcName = "usp_GetTaxGift_CodeGen",
                    .RootName = "TaxGift_CodeGen",
                    .RootDisplayName = "TaxGift_CodeGen"
                }

            Dim errMsg As String = vbNullString
            LastActivityDateTime = Now

            Try

                ' remove expired cache records (prevents unbounded cache growth)
                For n = 1 To CacheItemList.Count
                    ' Takes items Count times in all and puts back only those whose ExpiryDateTime
                    ' is still ahead, so expired items are gone before the search below.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
                Next

                ' get the most recent non expired CacheItem
                For Each cachedResult In From item In CacheItemList
                                         Order By item.ExpiryDateTime Descending

                    ' Both branches require the cached TaxReturnID to match the requested one
                    ' through GeneralHelpers.ExactMatch. IsFromCorp, IsFromPerson and TSJTypeID
                    ' play no part in the match, because ApplyLinq applies them to the cached rows
                    ' afterwards.
                    If cachedResult.IsMaxRows Then
                        ' if original query result was limited by maxrows then requeried data cache items must also match the filter
                        If GeneralHelpers.ExactMatch(cachedResult.TaxReturnID, TaxReturnID) Then
                            newCacheItem = cachedResult
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(cachedResult.TaxReturnID, TaxReturnID) Then
                            newCacheItem = cachedResult
                            Exit For
                        End If
                    End If

                Next

                ' create and load a new CacheItem if none currently exists
                If newCacheItem.MasterData Is Nothing Then

                    Dim startTimeTicks As Long = 0
                    ' Reaching here means no cached item matched; the current tick count becomes
                    ' the new item's CacheItemID, the value CacheExists looks up.
                    newCacheItem.CacheItemID = Now.Ticks
                    ' The timeout, expiry minutes and row limit all come from the DataLayer
                    ' settings for this stored procedure.
                    newCacheItem.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxGift_CodeGen)
                    newCacheItem.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxGift_CodeGen)
                    newCacheItem.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxGift_CodeGen)

                    Dim conn As New Connection
                    Dim sqlComm As SqlClient.SqlCommand
                    Dim sqlAdapter As New SqlClient.SqlDataAdapter
                    Dim sqlData As New DataTable

                    startTimeTicks = Now.Ticks
                    ' Records on the item the parameters the query used; the command below gets
                    ' its own list from a second read of SQLParameters.
                    newCacheItem.Parameters = newCacheItem.SQLParameters

                    Try
                        ShowDALHourGlass?.Invoke()
                        ' A failed open becomes an Exception carrying the connection's error text,
                        ' which the general Catch passes to Finalise.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        sqlComm = New SqlClient.SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = newCacheItem.QueryTimeout,
                                .CommandText = newCacheItem.ProcName
                            }

                        sqlComm.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)

                        sqlAdapter.SelectCommand = sqlComm

                        ' BeginLoadData suspends notifications, index upkeep and constraint checks
                        ' while Fill loads the rows; EndLoadData turns them back on.
                        sqlData.BeginLoadData()

                        sqlAdapter.Fill(sqlData)

                        sqlData.EndLoadData()

                        Dim maxSqlReturnRows As Integer = sqlData.Rows.Count
                        ' Over the limit, the item is flagged IsMaxRows and keeps only the first
                        ' MaxRows rows. For example, 1,200 returned rows with MaxRows 1,000 leave
                        ' 1,000 rows and IsMaxRows True.
                        If maxSqlReturnRows > newCacheItem.MaxRows Then

                            newCacheItem.IsMaxRows = True

                            ' remove excess rows
                            sqlData = (From e In sqlData Take newCacheItem.MaxRows.Value).CopyToDataTable()
                        End If

                        ' This loaded table is what later cache hits reuse and what ApplyLinq
                        ' filters.
                        newCacheItem.MasterData = sqlData

                        ' add newcacheitem to cache
                        CacheItemList.Add(newCacheItem)

                        ' finalise cache
                        newCacheItem.Finalise(errMsg, startTimeTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException

                        ' SQL error
                        newCacheItem.Finalise(errMsg, startTimeTicks, Nothing, Nothing, ex, False)

                    Catch ex As Exception

                        ' code error
                        newCacheItem.Finalise(errMsg, startTimeTicks, Nothing, ex, Nothing, False)

                    Finally
                        ' Runs on success and failure alike, so the connection is closed and the
                        ' adapter disposed whether or not Fill threw.
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        sqlAdapter.Dispose()
                    End Try

                    ' An item whose Success is False is returned as it stands, skipping both the
                    ' max-rows callback and the filters.
                    If Not newCacheItem.Success Then
                        Return newCacheItem
                    End If
                End If

                ' Also fires on cache hits, since IsMaxRows is stored on the cached item, so
                ' callers hear that the rows were cut each time the result is read.
                If newCacheItem.IsMaxRows Then
                    HandleDALIsMaxRows?.Invoke(newCacheItem)
                End If

                ' perform any linq queries
                Return newCacheItem.ApplyLinq(IsFromCorp, IsFromPerson, TSJTypeID)

            Finally
                ' Runs on every exit from Get, including the early return and cache hits, although
                ' ShowDALHourGlass is invoked only when loading from the database.
                HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    #End Region

    #Region "Cache Expiry"

    Public Class CacheExpiry


    End Class

    #End Region

    #Region "CacheItem"

    ''' <summary>
    ''' TaxGift_CodeGen Cache Item - a cached result
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CacheItem

        Inherits DAL.Framework.CacheItem

        #Region "Definitions"

        ''' <summary>
        ''' The only key of the cached query: the sole stored-procedure parameter, and the value Get
        ''' matches cached items by.
        ''' </summary>
        Public Property TaxReturnID As Integer?

        #End Region

        #Region "SP Params"

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim p As New List(Of SqlClient.SqlParameter)

                p.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))

                Return p
            End Get
        End Property

        #End Region

        #Region "Linq Parameters"

        ''' <summary>
        ''' Filter values recorded on the item ApplyLinq returns; Get does not send them to the
        ''' stored procedure.
        ''' </summary>
        Public Property IsFromCorp As Boolean

        Public Property IsFromPerson As Boolean

        Public Property TSJTypeID As Integer?


        ''' <summary>
        ''' Lists the three filter values followed by the TaxReturnID parameter; ApplyLinq checks
        ''' this list before filtering.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim p As New List(Of SqlClient.SqlParameter)

                p.Add(ParameterHelper.CreateParameter("IsFromCorp", SqlDbType.Bit, ParameterDirection.Input, IsFromCorp))
                p.Add(ParameterHelper.CreateParameter("IsFromPerson", SqlDbType.Bit, ParameterDirection.Input, IsFromPerson))
                p.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))

                ' add standard parameters
                p.AddRange(SQLParameters)

                Return p
            End Get
        End Property

        #End Region

        #Region "Constructors"

        Public Sub New()

            MyBase.New()

        End Sub

        Public Sub New(ByVal TaxReturnID As Integer?)

            Me.New()

            Me.TaxReturnID = TaxReturnID

        End Sub

        #End Region

        #Region "GetTSJTYpecodeGen" 

        ''' <summary>
        ''' Apply Linq to TaxGiftCodeGen data
        ''' </summary>
        ''' <remarks></remarks>
        Public Function ApplyLinq(ByVal IsFromCorp As Boolean, ByVal IsFromPerson As Boolean, ByVal TSJTypeID As Integer?) As CacheItem

            ' Builds a new item holding the requested filter values plus the cached item's
            ' identity, expiry and max-rows flag, leaving the cached item and its MasterData
            ' unchanged.
            Dim newCacheItem As New CacheItem(Me.TaxReturnID)
            newCacheItem.IsFromCorp = IsFromCorp
            newCacheItem.IsFromPerson = IsFromPerson
            newCacheItem.TSJTypeID = TSJTypeID
            With newCacheItem
                .CacheItemID = Me.CacheItemID
                .CacheExpiryMins = Me.CacheExpiryMins
                .ExpiryDateTime = Me.ExpiryDateTime
                .ProcName = Me.ProcName
                .RootName = Me.RootName
                .RootDisplayName = Me.RootDisplayName
                .IsMaxRows = Me.IsMaxRows
            End With

            ' if linq parameters exist then apply filter
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

                Dim filteredDT As IEnumerable(Of DataRow)
                Try
                    ' A False flag adds no condition, while a True flag keeps only rows whose
                    ' column is True. With IsFromCorp True, IsFromPerson False and TSJTypeID 2, a
                    ' row with ISFROMCORP True and TSJTYPEID 2 stays, while one with TSJTYPEID 3
                    ' is dropped.
                    filteredDT = From row In Me.MasterData
                                                                          Where (If(newCacheItem.IsFromCorp, row.Field(Of Boolean)(Fields.ISFROMCORP) = True, True)) _
                                                                         AndAlso (If(newCacheItem.IsFromPerson, row.Field(Of Boolean)(Fields.ISFROMPERSON) = True, True)) _
                                                                         AndAlso If(newCacheItem.TSJTypeID.HasValue, If(newCacheItem.TSJTypeID.HasValue, row.Field(Of Integer?)(Fields.TSJTYPEID) = newCacheItem.TSJTypeID, CType(False, Boolean?)), True)
                                                                          Select row
                    ' ToList runs the deferred query here, so a failure while reading a row, such
                    ' as a DBNull in a Boolean column, is wrapped by the Catch below.
                    filteredDT = filteredDT.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxGift_CodeGen", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no rows match the result is
                ' a Clone: the same columns with no rows.
                If filteredDT IsNot Nothing AndAlso filteredDT.Count > 0 Then
                    newCacheItem.MasterData = filteredDT.CopyToDataTable
                Else
                    newCacheItem.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy gives the caller its own table holding every cached row.
                newCacheItem.MasterData = Me.MasterData.Copy
            End If


            Return newCacheItem

        End Function

        #End Region

    End Class

    #End Region

    ''' <summary>
    ''' Field names
    ''' </summary>
    ''' <remarks></remarks>
    Public Module Fields

        ''' <summary>
        ''' Column names of the TaxGift_CodeGen result set; ApplyLinq reads ISFROMCORP, ISFROMPERSON
        ''' and TSJTYPEID.
        ''' </summary>
        Public GIFTDESC As String = "GIFTDESC"
        Public GIFTTOFROMTEXT As String = "GIFTTOFROMTEXT"
        Public ISFROMCORP As String = "ISFROMCORP"
        Public ISFROMPERSON As String = "ISFROMPERSON"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public USDGIFTAMT As String = "USDGIFTAMT"
        Public TSJTYPEID As String = "TSJTYPEID"
        Public GIFTDATEUSTEXT As String = "GIFTDATEUSTEXT"

    End Module

End Namespace
