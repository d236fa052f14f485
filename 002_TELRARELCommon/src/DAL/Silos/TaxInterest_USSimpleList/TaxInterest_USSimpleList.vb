' Serves the rows of the usp_GetTaxInterest_USSimpleList procedure through an in-memory cache
' keyed by TaxReturnID, with optional per-user row security. API.Get first resolves the caller's
' composite user name from WebUID, and finalises without data when row security is on and no
' WebUID is given. It then sweeps expired entries and either reuses a matching entry or fills a
' new one from the database, trimmed to MaxRows. The cache holds unfiltered data shared by all
' users. CacheItem.ApplyLinq returns a separate copy limited to the client IDs the user may see,
' using the column names in Fields.
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxInterest_USSimpleList

    Public Class API

        Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Shared by every caller of this instance regardless of WebUID, because row filtering
        ''' happens after the cache lookup.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxInterest_USSimpleList"

        ''' <summary>
        ''' True only when exactly one cached item carries this ID; none or duplicates give False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        ''' <summary>
        ''' WebUID takes no part in choosing the cached item; it only supplies the user name passed
        ''' to Finalise and decides which rows ApplyLinq keeps.
        ''' </summary>
        Public Function [Get](Optional TaxReturnID As Nullable(Of Integer) = Nothing, Optional WebUID As Nullable(Of Integer) = Nothing) As CacheItem

            Dim cacheItem As New CacheItem(TaxReturnID)

            cacheItem.ProcName = "usp_GetTaxInterest_USSimpleList"
            cacheItem.RootName = "TaxInterest_USSimpleList"
            cacheItem.RootDisplayName = "TaxInterest_USSimpleList"

            ' Stays Nothing when no WebUID is given, and Finalise then receives Nothing.
            Dim composedUserName As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                'Get composed username
                If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    ' With row security on, a call without a user is finalised and returned before
                    ' any cache or database work; only this path passes True as Finalise's last
                    ' argument.
                    cacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return cacheItem
                ElseIf WebUID IsNot Nothing Then
                    ' The user record comes from another silo's Get; on failure its extended error
                    ' message is handed on to this item.
                    Dim cacheItemUser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If cacheItemUser.Success = False Then
                        cacheItem.Finalise(composedUserName, Nothing, cacheItemUser.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return cacheItem
                    Else
                        ' Reads the first row only, so a successful user lookup is expected to
                        ' return at least one row.
                        composedUserName = cacheItemUser.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    End If
                End If

                'Remove any expired items from the cache
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Each pass removes one item and re-adds it only if unexpired, so after Count
                    ' passes only live entries remain.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                'Newest first if re-created with different parameters
                For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) = False Then Continue For
                        cacheItem = item
                        Exit For
                    Else
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            cacheItem = item
                            Exit For
                        End If
                    End If
                Next

                'Rehydrate request from database and add to cache
                If cacheItem.MasterData Is Nothing Then

                    ' The tick count at fill time becomes the ID that CacheExists tests.
                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxInterest_USSimpleList)
                    cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxInterest_USSimpleList)
                    cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxInterest_USSimpleList)

                    Dim conn As New Framework.Connection
                    Dim sqlCommand As SqlClient.SqlCommand
                    Dim sqlAdapter As New SqlClient.SqlDataAdapter
                    Dim sqlDataTable As New DataTable
                    Dim queryStartDateTicks As Long = DateTime.Now.Ticks

                    ' Each SQLParameters read builds new SqlParameter objects, so the stored list
                    ' and the command's set share no instances.
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failed open is raised as an exception so the general Catch reports it.
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)
                        sqlCommand = New SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                        }
                        sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                        sqlAdapter.SelectCommand = sqlCommand

                        sqlDataTable.BeginLoadData()
                        sqlAdapter.Fill(sqlDataTable)
                        sqlDataTable.EndLoadData()

                        'Apply MaxRows
                        Dim actualRowCount = sqlDataTable.Rows.Count
                        ' Example: MaxRows 200 with 250 rows returned sets IsMaxRows and keeps the
                        ' first 200 rows.
                        If actualRowCount > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            sqlDataTable = sqlDataTable.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
                        End If

                        cacheItem.MasterData = sqlDataTable

                        ' The full, unfiltered table is what gets cached; per-user filtering is
                        ' applied on every return instead.
                        CacheItemList.Add(cacheItem)
                        cacheItem.Finalise(composedUserName, queryStartDateTicks, Nothing, Nothing, Nothing, False)

                    Catch sqlEx As SqlClient.SqlException
                        ' composedUserName reaches Finalise on every path, success or failure.
                        cacheItem.Finalise(composedUserName, queryStartDateTicks, Nothing, Nothing, sqlEx, False)
                    Catch ex As Exception
                        cacheItem.Finalise(composedUserName, queryStartDateTicks, Nothing, ex, Nothing, False)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        sqlAdapter.Dispose()
                    End Try

                    ' A failure returns the new item directly, skipping ApplyLinq and the MaxRows
                    ' handler.
                    If cacheItem.Success = False Then
                        Return cacheItem
                    End If

                End If

                ' The handler receives the cached item, before row-security filtering.
                If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

                ' Callers get a new item from ApplyLinq rather than the cached instance, so
                ' changes to its table do not reach the cache.
                Return cacheItem.ApplyLinq(WebUID)

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property TaxReturnID As Nullable(Of Integer)

        Public Sub New()
        End Sub

        Public Sub New(TaxReturnID As Nullable(Of Integer))
            Me.TaxReturnID = TaxReturnID
        End Sub

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim listSqlParameter As New List(Of SqlClient.SqlParameter)
                listSqlParameter.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                Return listSqlParameter
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim listSqlParameter As New List(Of SqlClient.SqlParameter)
                listSqlParameter.AddRange(SQLParameters)
                Return listSqlParameter
            End Get
        End Property

        ''' <summary>
        ''' Only the properties listed in the initializer carry over to the copy; its table is
        ''' copied or filtered below.
        ''' </summary>
        Public Function ApplyLinq(WebUID As Nullable(Of Integer)) As CacheItem

            Dim cacheItem As New CacheItem(TaxReturnID) With {
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
            }

            'Apply any Row Security preferences
            Dim clientIds As New List(Of Nullable(Of Integer))
            If WebUID IsNot Nothing Then
                ' Distinct CLIENTID values from the user's row-security records; without a WebUID
                ' the list stays empty and unused.
                clientIds = RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Nullable(Of Integer))(RowSecurity.Fields.CLIENTID)
            End If

            If WebUID IsNot Nothing Then
                'Apply row security filtering by Client ID
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' A row is kept when its CLIENTID is Nothing or appears in clientIds, e.g.
                    ' clientIds {3, 7} and rows with 3, 5 and Nothing keep the rows for 3 and
                    ' Nothing; Where is deferred, so this lambda actually runs at rows.Count and
                    ' CopyToDataTable below.
                    rows = MasterData.AsEnumerable.Where(Function(row)
                                                             If WebUID IsNot Nothing AndAlso row.Field(Of Nullable(Of Integer))(Silos.TaxInterest_USSimpleList.Fields.CLIENTID) IsNot Nothing Then
                                                                 Return clientIds.Contains(row.Field(Of Nullable(Of Integer))(Silos.TaxInterest_USSimpleList.Fields.CLIENTID))
                                                             Else
                                                                 Return True
                                                             End If
                                                         End Function).Select(Function(row) row)
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxInterest_USSimpleList", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone
                ' supplies the schema with no rows.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    cacheItem.MasterData = rows.CopyToDataTable
                Else
                    cacheItem.MasterData = MasterData.Clone 'Empty table
                End If
            Else
                ' Without a WebUID every row is returned, as a copy so the cached table itself is
                ' never handed out.
                cacheItem.MasterData = MasterData.Copy
            End If

            Return cacheItem

        End Function

    End Class

    Public Module Fields

        ''' <summary>
        ''' Column names of the procedure's result set; CLIENTID drives the row-security filter in
        ''' ApplyLinq.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public TAXINTERESTFULLNAME As String = "TAXINTERESTFULLNAME"
        Public TAXINTERESTID As String = "TAXINTERESTID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

    End Module

End Namespace
