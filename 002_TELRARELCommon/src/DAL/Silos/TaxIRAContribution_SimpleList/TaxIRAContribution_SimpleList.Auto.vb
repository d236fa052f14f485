' Fetches a short list of IRA contributions for a tax return by running
' usp_GetTaxIRAContribution_SimpleList, and caches the unfiltered table under TaxReturnID. Results
' are then narrowed to the clients a web user may see. API.Get first checks the caller: with row
' security on, a call without WebUID ends at once, and a given WebUID must resolve to a user name.
' It then drops expired entries and either reuses the freshest exact match or queries and caps the
' rows. Last, it passes the item through ApplyLinq, which returns a new CacheItem with its own
' filtered copy of the table.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxIRAContribution_SimpleList

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Property TaxReturnID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)

            Get
                Return New List(Of SqlParameter) From
                    {Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)}
            End Get

        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)

            Get
                Dim result As New List(Of SqlParameter)
                result.AddRange(SQLParameters)
                Return result
            End Get

        End Property

        Public Sub New()

        End Sub

        Public Sub New(TaxReturnID As Integer?)
            Me.TaxReturnID = TaxReturnID
        End Sub

        ''' <summary>
        ''' Builds the caller's view of a cached item without changing it. The returned item copies
        ''' the id, expiry, names and IsMaxRows, and gets its own DataTable, so callers can edit
        ''' their table without altering the cache.
        ''' </summary>
        Public Function ApplyLinq(WebUID As Integer?) As CacheItem

            Dim result As New CacheItem(TaxReturnID) With {.CacheItemID = CacheItemID,
                                                           .CacheExpiryMins = CacheExpiryMins,
                                                           .ExpiryDateTime = ExpiryDateTime,
                                                           .ProcName = ProcName,
                                                           .RootName = RootName,
                                                           .RootDisplayName = RootDisplayName,
                                                           .IsMaxRows = IsMaxRows}

            Dim clientIDs As New List(Of Integer?)
            If WebUID.HasValue Then
                ' The RowSecurity rows for this user are reduced to their distinct CLIENTID
                ' values.
                clientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)
            End If

            If WebUID.HasValue Then

                Dim filteredResult As IEnumerable(Of DataRow)

                ' A row is kept when its CLIENTID is Nothing or is one of the user's clients. For
                ' example, with client ids 3 and 7, rows with CLIENTID 3, 5 and Nothing keep 3 and
                ' Nothing.
                Try
                    'Explicitly define the row filter
                    filteredResult = From row As DataRow In MasterData
                                     Where If(WebUID.HasValue, If(row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing, clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)), True), True)
                                     Select row

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxIRAContribution_SimpleList", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no row is kept, Clone gives
                ' an empty table with the same columns.
                If filteredResult IsNot Nothing AndAlso filteredResult.Count > 0 Then
                    result.MasterData = filteredResult.CopyToDataTable
                Else
                    result.MasterData = MasterData.Clone
                End If

            Else

                ' Without a WebUID no filter applies, but Copy still gives the caller a separate
                ' table with every row.
                result.MasterData = MasterData.Copy

            End If

            Return result

        End Function

    End Class

    Public Class CacheExpiry

        Public Sub New()
        End Sub

    End Class

    Public Class API

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "TaxIRAContribution_SimpleList"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean

            Get
                Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
            End Get

        End Property

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            Dim result As New CacheItem(TaxReturnID) With {.ProcName = "usp_GetTaxIRAContribution_SimpleList", .RootName = "TaxIRAContribution_SimpleList", .RootDisplayName = "TaxIRAContribution_SimpleList"}

            Dim currentWebUsername As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' With row security on, a call without WebUID ends here without touching the cache
                ' or the database.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then

                    result.Finalise(Nothing, Nothing, , , , True)
                    Return result

                ElseIf WebUID.HasValue Then

                    ' Resolves the user name later passed to Finalise; a failed lookup returns its
                    ' error message before any query.
                    Dim getCurrentUserName = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not getCurrentUserName.Success Then

                        result.Finalise(currentWebUsername, , getCurrentUserName.ExtendedErrorMessage, , , False)
                        Return result

                    Else

                        ' Reads the first row, so the lookup must return at least one row on
                        ' success.
                        currentWebUsername = getCurrentUserName.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

                    End If

                End If

                ' Each item present at the start is taken out and put back only if it has not
                ' expired.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' The cache key is TaxReturnID alone, not WebUID, so one stored table serves every
                ' user; per-user filtering happens afterwards in ApplyLinq.
                For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item As CacheItem) item.ExpiryDateTime)

                    If cachedItem.IsMaxRows Then

                        If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                            result = cachedItem
                            Exit For
                        Else
                            Continue For
                        End If

                    Else

                        If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                            result = cachedItem
                            Exit For
                        End If

                    End If

                Next

                ' Reached only when no cached item matched.
                If result.MasterData Is Nothing Then

                    result.CacheItemID = DateTime.Now.Ticks
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxIRAContribution_SimpleList)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxIRAContribution_SimpleList)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxIRAContribution_SimpleList)

                    Dim conn As New Connection
                    Dim sqlCmd As SqlCommand
                    Dim sqlAdaptor As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim start As Long = DateTime.Now.Ticks

                    result.Parameters = result.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        sqlCmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                        sqlCmd.Parameters.AddRange(result.SQLParameters.ToArray)

                        sqlAdaptor.SelectCommand = sqlCmd
                        dt.BeginLoadData()
                        sqlAdaptor.Fill(dt)
                        dt.EndLoadData()

                        Dim actualRows As Integer = dt.Rows.Count
                        ' For example, with MaxRows 200 and 350 rows returned, the first 200 are
                        ' kept and IsMaxRows is set.
                        If actualRows > result.MaxRows Then

                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable

                        End If

                        result.MasterData = dt

                        ' The cache holds the unfiltered table; it is filtered for the user only
                        ' on the way out.
                        CacheItemList.Add(result)

                        result.Finalise(currentWebUsername, start)

                    Catch sqlEx As SqlException

                        result.Finalise(currentWebUsername, start, , , sqlEx)

                    Catch ex As Exception

                        result.Finalise(currentWebUsername, start, , ex)

                    Finally

                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        sqlAdaptor.Dispose()

                    End Try

                    ' A failed result goes back as it is, without ApplyLinq or the max-rows
                    ' handler.
                    If Not result.Success Then Return result

                End If

                If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)

                ' Cache hits and fresh loads both pass through ApplyLinq, so the caller never
                ' receives the cached item itself.
                Return result.ApplyLinq(WebUID)

            Finally

                ' Runs on every exit, including the early returns for row security and user
                ' lookup.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

    Public Module Fields

        Public TAXIRACONTRIBUTIONID As String = "TAXIRACONTRIBUTIONID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public CONTRIBUTIONFULLNAME As String = "CONTRIBUTIONFULLNAME"
        ''' <summary>
        ''' ApplyLinq filters on this column.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

    End Module

End Namespace
