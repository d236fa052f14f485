' Serves TaxPFIC_SimpleList rows filtered by TaxPFICID, TaxReturnID and SaleInCapitalGain_IsNo,
' caching the results of usp_GetTaxPFIC_SimpleList in CacheItemList. When row security is on, Get
' refuses to run without a WebUID. Given a WebUID, it first resolves the caller's composite user
' name through DBUser_DALSecurity and passes that name to Finalise. A cached complete item fetched
' with broader keys may serve a narrower request, so each successful result goes through ApplyLinq
' with the request's own arguments.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPFIC_SimpleList

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxPFIC_SimpleList"

        ''' <summary>
        ''' Returns True only when exactly one cached item has this CacheItemID, so none or
        ''' duplicates give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional TaxPFICID As System.Int32? = Nothing, Optional TaxReturnID As System.Int32? = Nothing, Optional SaleInCapitalGain_IsNo As Boolean = False, Optional WebUID As System.Int32? = Nothing) As CacheItem

            Dim retval As New CacheItem(TaxPFICID, TaxReturnID, SaleInCapitalGain_IsNo)
            retval.ProcName = "usp_GetTaxPFIC_SimpleList"
            retval.RootName = "TaxPFIC_SimpleList"
            retval.RootDisplayName = "TaxPFIC_SimpleList"

            Dim webUsername As String = Nothing

            LastActivityDateTime = Date.Now

            Try

                'check whether user has rights to view
                If RENNONOR.IsRowSecurity Then

                    ' With row security on and no WebUID, Get returns before any cache or database
                    ' access; this is the only path that sets the sixth Finalise argument to True.
                    If Not WebUID.HasValue Then

                        ' short circuit it, nothing will be returned from this silo, unless WebUID was passed in
                        retval.Finalise(Nothing, , , , , True)
                        Return retval

                    End If

                End If

                Dim DBUserCacheItem As Framework.CacheItem

                If WebUID.HasValue Then

                    ' A failed user lookup ends the call and hands the lookup's
                    ' ExtendedErrorMessage to Finalise; webUsername is still Nothing at this
                    ' point.
                    DBUserCacheItem = DataLayer.DBUser_DALSecurity.Get(WebUID)

                    If Not DBUserCacheItem.Success Then

                        retval.Finalise(webUsername, , DBUserCacheItem.ExtendedErrorMessage)

                        Return retval

                    End If

                    ' Reads only the first row, so a successful lookup is expected to return at
                    ' least one row.
                    webUsername = DBUserCacheItem.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

                End If

                'remove dead items in the cache
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Each item is taken once and re-added only if its ExpiryDateTime is still
                    ' after now.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                For Each item In CacheItemList.OrderByDescending(Function(cacheItem) cacheItem.ExpiryDateTime)

                    If item.IsMaxRows Then

                        ' A truncated item may lack rows, so it is reused only when all three keys
                        ' match exactly. The Boolean argument is wrapped as Boolean? for the
                        ' ExactMatch comparison.
                        If GeneralHelpers.ExactMatch(item.TaxPFICID, TaxPFICID) AndAlso
                           GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) AndAlso
                           GeneralHelpers.ExactMatch(item.SaleInCapitalGain_IsNo, New Boolean?(SaleInCapitalGain_IsNo)) Then

                            retval = item
                            Exit For

                        End If

                    Else

                        ' For a complete item, a Nothing key acts as a wildcard, and a False flag
                        ' accepts either request value. For example, an item cached for (Nothing,
                        ' 42, False) serves a request for (7, 42, True) but not one for
                        ' TaxReturnID 99.
                        If item.TaxPFICID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.TaxPFICID, TaxPFICID) Then Continue For
                        If item.TaxReturnID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then Continue For
                        If item.SaleInCapitalGain_IsNo AndAlso item.SaleInCapitalGain_IsNo <> SaleInCapitalGain_IsNo Then Continue For

                        retval = item
                        Exit For

                    End If

                Next

                ' On a miss, retval still holds the request's own keys, so the query runs for
                ' exactly those keys and is never widened.
                If retval.MasterData Is Nothing Then

                    'retrieve from the database if the cache item wasn't found, or masterdata is nothing
                    retval.CacheItemID = Date.Now.Ticks
                    retval.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPFIC_SimpleList)
                    retval.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPFIC_SimpleList)
                    retval.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPFIC_SimpleList)

                    Dim conn As New Connection
                    Dim command As SqlCommand
                    Dim sda As New SqlDataAdapter
                    Dim dt As New DataTable

                    Dim cacheCallStartTime As Long = Date.Now.Ticks

                    retval.Parameters = retval.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke

                        ' A failed open throws a general Exception, which the second Catch
                        ' handles.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                            Throw New Exception(conn.ConnectionError)

                        End If

                        command = New SqlCommand With
                            {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = retval.QueryTimeout,
                                .CommandText = retval.ProcName
                            }

                        command.Parameters.AddRange(retval.SQLParameters.ToArray)

                        sda.SelectCommand = command

                        dt.BeginLoadData()
                        sda.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount As Int32 = dt.Rows.Count

                        ' build out MasterData
                        If rowCount > retval.MaxRows Then

                            retval.IsMaxRows = True

                            ' With MaxRows 200 and 250 rows returned, the first 200 are kept and
                            ' IsMaxRows is set. That flag later limits this item to exact-key
                            ' reuse.
                            dt = dt.AsEnumerable.Take(retval.MaxRows).CopyToDataTable

                        End If

                        retval.MasterData = dt

                        ' Only an item whose fill succeeded is cached.
                        CacheItemList.Add(retval)

                        retval.Finalise(webUsername, cacheCallStartTime)

                    Catch ex As SqlException

                        retval.Finalise(webUsername, cacheCallStartTime, , , ex)

                    Catch ex As Exception

                        retval.Finalise(webUsername, cacheCallStartTime, , ex)

                    Finally

                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        sda.Dispose()

                    End Try

                    ' Failures return without ApplyLinq or the max-rows handler.
                    If Not retval.Success Then Return retval

                End If

                If retval.IsMaxRows Then

                    HandleDALIsMaxRows?.Invoke(retval)

                End If

                ' A cached hit may be broader than the request, so ApplyLinq receives the
                ' request's arguments, including WebUID, rather than the item's own keys.
                Return retval.ApplyLinq(TaxPFICID, TaxReturnID, SaleInCapitalGain_IsNo, WebUID)

            Finally

                ' Runs on every exit, including the row-security and user-lookup returns where the
                ' show callback never ran.
                RENNONOR.HideDALHourGlass?.Invoke

            End Try

        End Function

    End Class

End Namespace
