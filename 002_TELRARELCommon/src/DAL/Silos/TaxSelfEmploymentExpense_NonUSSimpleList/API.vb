' Serves the usp_GetTaxSelfEmploymentExpense_NonUSSimpleList result through an in-memory list of
' CacheItem objects held by each API instance. Get applies the row-security gate and resolves the
' caller's composite user name. It then drops expired entries and reuses the newest cached item
' whose key covers the requested IDs. If there is no such item, it runs the procedure with the
' credentials given to the constructor and caches the result. On success, ApplyLinq hands back a
' new filtered copy, and the RENNONOR hooks bracket a fetch with an hourglass and report truncated
' results.
Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxSelfEmploymentExpense_NonUSSimpleList

    Public Class API

#Region " Locals "

        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
#End Region

#Region " Constructors "

        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region ' Constructors

#Region " Proiperties (Private/Shared\TaxSelfEmploymentExpense_NonUSSimpleList static cache) "

        ''' <summary>
        ''' There is no Shared modifier, so each API object keeps its own cache. BlockingCollection
        ''' supplies the concurrent TryTake and Add that the purge loop in Get relies on.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "TaxSelfEmploymentExpense_NonUSSimpleList"

        ''' <summary>
        ''' True only when exactly one cached item carries this ID. No match and duplicate IDs both
        ''' give False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Dim Count = CacheItemList.Where(Function(item) item.CacheItemID = id).Count
                Return Count = 1
            End Get
        End Property

#End Region ' Proiperties (Private/Shared\TaxSelfEmploymentExpense_NonUSSimpleList static cache)

#Region " Methods (Public) "

        ''' <summary>
        ''' TaxReturnID and TaxSelfEmploymentID form both the cache key and the row filter, and
        ''' Nothing means no restriction on that column. WebUID, when given, also turns on client
        ''' permission filtering in ApplyLinq.
        ''' </summary>
        Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional TaxSelfEmploymentID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            'instantiate helper objects...
            Dim currentItem As New CacheItem(TaxReturnID, TaxSelfEmploymentID) With {
                                    .ProcName = "usp_GetTaxSelfEmploymentExpense_NonUSSimpleList",
                                    .RootName = CacheName,
                                    .RootDisplayName = CacheName
                                }

            Dim CompositeUserName As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                '***********************************************
                ' clear out expired items based on TaxSelfEmploymentExpense_NonUSSimpleList specific dependency...
                '***********************************************

                If RENNONOR.IsRowSecurity AndAlso (Not WebUID.HasValue) Then
                    '
                    'AS OF 29th Jan 2021 we no longer support rowseurity if not authorised for specific screen
                    '
                    currentItem.Finalise(CompositeUserName, Nothing, Nothing, Nothing, Nothing, True)
                    ' With row security on, a call without WebUID is finalised with no data and
                    ' returned before any cache lookup or fetch.
                    Return currentItem
                Else

                    If WebUID.HasValue Then
                        ' The composite user name found here is passed to every later Finalise. A
                        ' failed lookup ends the call, carrying the lookup's ExtendedErrorMessage.
                        Dim _CacheItemDBUser As DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                        If _CacheItemDBUser.Success Then
                            CompositeUserName = _CacheItemDBUser.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                        Else
                            currentItem.Finalise(CompositeUserName, Nothing, _CacheItemDBUser.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return currentItem
                        End If
                    End If

                    'remove expired items...
                    For n = 1 To CacheItemList.Count
                        Dim taken As CacheItem = Nothing
                        ' This loop visits each item once. BlockingCollection is FIFO by default,
                        ' so taking Count items and re-adding only those whose ExpiryDateTime is
                        ' still ahead drops every expired entry and keeps the rest.
                        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                    Next

                    'look for a non-expired match...
                    For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

                        ' Items are scanned newest expiry first, so the freshest match wins. A
                        ' truncated item lacks rows, so it is reused only for the identical key,
                        ' because narrowing it for another key could omit rows beyond the cut.
                        If item.IsMaxRows Then
                            If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) AndAlso GeneralHelpers.ExactMatch(item.TaxSelfEmploymentID, TaxSelfEmploymentID) Then
#Region " Exact Match (Special Case) "

                                currentItem = item
                                Exit For

#End Region
                            End If
                        Else
                            ' A complete item fetched with a wider key covers narrower requests.
                            ' For example, an item cached for (5, Nothing) serves a request for
                            ' (5, 7), and ApplyLinq then keeps only rows with TaxSelfEmploymentID
                            ' 7.
                            If Not item.TaxReturnID.HasValue OrElse GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                                If Not item.TaxSelfEmploymentID.HasValue OrElse GeneralHelpers.ExactMatch(item.TaxSelfEmploymentID, TaxSelfEmploymentID) Then
#Region " Match "

                                    currentItem = item
                                    Exit For

#End Region
                                End If
                            End If
                        End If
                    Next

                    ' Cached items always have MasterData, so only a request with no hit reaches
                    ' the database.
                    If currentItem.MasterData Is Nothing Then
                        '**********************
                        ' we still need masterdata...
                        '**********************

                        currentItem.CacheItemID = DateTime.Now.Ticks
                        ' Timeout, expiry minutes and row limit are read from the DataLayer
                        ' settings for this silo on each fetch.
                        currentItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(APEnums.QueryTimeout.TaxSelfEmploymentExpense_NonUSSimpleList)
                        currentItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(APEnums.CacheExpiry.TaxSelfEmploymentExpense_NonUSSimpleList)
                        currentItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(APEnums.MaxRows.TaxSelfEmploymentExpense_NonUSSimpleList)

                        Dim conn As New DAL.Framework.Connection
                        Dim cmd As SqlClient.SqlCommand
                        Dim SqlDataAdapter As New SqlClient.SqlDataAdapter
                        Dim dt As New DataTable
                        Dim StartingTicks As Long = DateTime.Now.Ticks

                        ' SQLParameters builds a new list on each read, so this stored list and
                        ' the one added to the command come from separate CreateParameter calls.
                        currentItem.Parameters = currentItem.SQLParameters

                        Try

                            RENNONOR.ShowDALHourGlass?.Invoke()

                            ' A connection failure becomes an exception, so it is reported through
                            ' the same Finalise path as other errors.
                            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                                Throw New Exception(conn.ConnectionError)
                            End If

                            cmd = New SqlClient.SqlCommand() With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = currentItem.QueryTimeout,
                                .CommandText = currentItem.ProcName
                            }
                            cmd.Parameters.AddRange(currentItem.SQLParameters.ToArray)

                            SqlDataAdapter.SelectCommand = cmd

                            'do fill...
                            dt.BeginLoadData()
                            SqlDataAdapter.Fill(dt)
                            dt.EndLoadData()

                            ' With MaxRows 500 and 620 rows returned, IsMaxRows becomes True and
                            ' only the first 500 rows are kept. If MaxRows is Nothing, the
                            ' comparison yields Nothing, which If treats as False.
                            If dt.Rows.Count > currentItem.MaxRows Then
                                currentItem.IsMaxRows = True
                                dt = dt.AsEnumerable.Take(currentItem.MaxRows.Value).CopyToDataTable
                            End If

                            '*****************
                            'insert this into the item Cache list...
                            '*****************

                            currentItem.MasterData = dt

                            '*****************
                            'insert this into the item Cache list...
                            '*****************

                            CacheItemList.Add(currentItem)

                            ' This is reached only after the item has joined the cache. On an
                            ' exception the Catch blocks finalise it with the error, and it is
                            ' never cached.
                            currentItem.Finalise(CompositeUserName, StartingTicks, Nothing, Nothing, Nothing, False)

                        Catch sqlex As SqlClient.SqlException
                            currentItem.Finalise(CompositeUserName, StartingTicks, Nothing, Nothing, sqlex, False)
                        Catch ex As Exception
                            currentItem.Finalise(CompositeUserName, StartingTicks, Nothing, ex, Nothing, False)
                        Finally
                            ' This runs whether or not the fill completed.
                            If conn IsNot Nothing Then conn.CloseConn()
                            conn.Dispose()
                            SqlDataAdapter.Dispose()
                        End Try

                        '*****************
                        ' synchronous load exit point (Success test)...
                        '*****************

                        If Not currentItem.Success Then
                            ' A failed fetch is returned unfiltered, skipping the max-rows handler
                            ' and ApplyLinq.
                            Return currentItem
                        End If
                    End If

                    ' This fires for truncated items whether they came from the cache or from this
                    ' fetch.
                    If currentItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(currentItem)

                    ' The caller gets a new CacheItem with its own DataTable, so edits cannot
                    ' reach the cached MasterData.
                    Return currentItem.ApplyLinq(TaxReturnID, TaxSelfEmploymentID, WebUID)

                End If

            Finally
                ' This runs on every exit, including the early returns, although the hourglass is
                ' shown only before a fetch.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

    End Class

End Namespace
