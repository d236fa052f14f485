' Fetches the simple non-US self-employment list for optional tax return and self-employment IDs
' plus two expense flags, caching each table read from usp_GetTaxSelfEmployment_NonUSSimpleList
' per set of arguments. Get first applies the row security check and resolves the caller's
' composite user name from WebUID. It then sweeps expired cache items and looks for a reusable
' one; only on a miss does it load from the database with the constructor's credentials, capping
' the table at MaxRows. WebUID is neither part of the cache key nor a SQL parameter; it reaches
' ApplyLinq along with the four arguments, and ApplyLinq produces the returned item.
Imports TELRAREL.Common.Helpers.RENNONOR
Imports System.ComponentModel
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data
Namespace DAL.Silos.TaxSelfEmployment_NonUSSimpleList
    Public Class API
        ''' <summary>
        ''' Shared by every Get on this instance. An item loaded for broad arguments may serve later
        ''' requests with narrower ones, as the matching loop below allows.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxSelfEmployment_NonUSSimpleList"
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From c In CacheItemList Where c.CacheItemID = id).Count = 1
            End Get
        End Property
        ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        Public Function [Get](
            Optional TaxReturnID As Integer? = Nothing,
            Optional TaxSelfEmploymentID As Integer? = Nothing,
            Optional Expense_IsYes As Boolean = False,
            Optional HasExpense_IsCarAndTruck As Boolean = False,
            Optional WebUID As Integer? = Nothing
        ) As CacheItem

            ' The cache key: the four query arguments, without WebUID.
            Dim CacheItem As New CacheItem(TaxReturnID, TaxSelfEmploymentID, Expense_IsYes, HasExpense_IsCarAndTruck)

            'Region Constants
            CacheItem.ProcName = "usp_GetTaxSelfEmployment_NonUSSimpleList"
            CacheItem.RootName = "TaxSelfEmployment_NonUSSimpleList"
            CacheItem.RootDisplayName = "TaxSelfEmployment_NonUSSimpleList"
            'End Region

            Dim compositeUserName As String = Nothing
            LastActivityDateTime = Date.Now

            Try
                'Region RowSecurity
                If IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ' With row security on and no WebUID, the item is finalised with the last flag
                    ' True and returned before any cache or database access.
                    CacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return CacheItem
                End If
                'End Region


                'Region Get User Composite Username
                If WebUID.HasValue Then

                    ' A failed user lookup is returned as this item's failure, carrying the
                    ' lookup's ExtendedErrorMessage.
                    Dim userCacheItem As DAL.Framework.CacheItem = DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not userCacheItem.Success Then
                        CacheItem.Finalise(compositeUserName, Nothing, userCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return CacheItem
                    End If
                    ' Reads the first row only. An empty user table makes Rows(0) throw, and since
                    ' the outer Try has no Catch, that exception leaves Get.
                    compositeUserName = userCacheItem.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
                'End Region


                'Remove expired items from cache
                'The AppStart/Init processes may call some API's which will add
                'a CacheItem to the BlockingCollection list. We have to handle
                'the cache addition, but when it comes to the first call to
                'the API, we want only to proceed with cache load if the Item
                'is not there yet, OR it has "recently" expired.

                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' The bound is read once, so each item present at the start is taken once.
                    ' Unexpired items go back to the tail of the default queue-backed collection;
                    ' expired ones are dropped.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'Try and use existing unexpired item in cache
                For Each existingItem In From item In CacheItemList Order By item.ExpiryDateTime Descending
                    ' A truncated table lacks rows past MaxRows, so it is reused only when all
                    ' four arguments match it exactly.
                    If existingItem.IsMaxRows Then
                        If Not (
                        GeneralHelpers.ExactMatch(existingItem.TaxReturnID, TaxReturnID) AndAlso
                        GeneralHelpers.ExactMatch(existingItem.TaxSelfEmploymentID, TaxSelfEmploymentID) AndAlso
                        GeneralHelpers.ExactMatch(existingItem.Expense_IsYes, New Boolean?(Expense_IsYes)) AndAlso
                        GeneralHelpers.ExactMatch(existingItem.HasExpense_IsCarAndTruck, New Boolean?(HasExpense_IsCarAndTruck))
                        ) Then Continue For
                        CacheItem = existingItem
                        Exit For
                    End If
                    ' For a complete table, a cached argument acts as a wildcard when it has no
                    ' value or is False. Example: an item cached with TaxReturnID Nothing,
                    ' TaxSelfEmploymentID Nothing and both flags False serves a request for 42, 7,
                    ' True, False. An item cached with Expense_IsYes True serves only requests
                    ' with True.
                    If Not existingItem.TaxReturnID.HasValue OrElse GeneralHelpers.ExactMatch(existingItem.TaxReturnID, TaxReturnID) Then
                        If Not existingItem.TaxSelfEmploymentID.HasValue OrElse GeneralHelpers.ExactMatch(existingItem.TaxSelfEmploymentID, TaxSelfEmploymentID) Then
                            If Not existingItem.Expense_IsYes OrElse existingItem.Expense_IsYes = Expense_IsYes Then
                                If Not existingItem.HasExpense_IsCarAndTruck OrElse existingItem.HasExpense_IsCarAndTruck = HasExpense_IsCarAndTruck Then
                                    CacheItem = existingItem
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next

                'If there is no master data currently loaded in the cache item, then we have to get it from the DB and 
                'populate the master content.
                If CacheItem.MasterData Is Nothing Then

                    'Set new Cache Item Datestamp as ID, for filtering expired items
                    CacheItem.CacheItemID = Date.Now.Ticks

                    'Set the QueryTimeout from configuration
                    CacheItem.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxSelfEmployment_NonUSSimpleList)
                    CacheItem.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxSelfEmployment_NonUSSimpleList)
                    ' When MaxRows has no value, the comparison below is Nothing, which If treats
                    ' as False, so nothing is cut.
                    CacheItem.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxSelfEmployment_NonUSSimpleList)
                    Dim exportConn As New DAL.Framework.Connection
                    Dim exportCmd As SqlClient.SqlCommand
                    Dim exportDA As New SqlClient.SqlDataAdapter
                    Dim exportDT As New DataTable
                    Dim dbCallStartTicks As Long = Date.Now.Ticks
                    CacheItem.Parameters = CacheItem.SQLParameters

                    Try
                        ShowDALHourGlass?.Invoke()

                        If Not exportConn.OpenConn(
                        _appDbCredentials.Server,
                        _appDbCredentials.Database,
                        _appDbCredentials.UserName,
                        _appDbCredentials.Password) Then
                            Throw New Exception(exportConn.ConnectionError)
                        End If

                        exportCmd = New SqlClient.SqlCommand With {
                      .Connection = exportConn.Conn,
                      .CommandType = CommandType.StoredProcedure,
                      .CommandTimeout = CacheItem.QueryTimeout,
                      .CommandText = CacheItem.ProcName
                  }

                        ' SQLParameters builds new objects on each read, so the command's
                        ' parameters are separate from those stored in Parameters. An SqlParameter
                        ' already in one collection cannot be added to another.
                        exportCmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

                        exportDA.SelectCommand = exportCmd

                        exportDT.BeginLoadData()
                        exportDA.Fill(exportDT)
                        exportDT.EndLoadData()

                        Dim RowsReturned As Integer = exportDT.Rows.Count
                        If RowsReturned > CacheItem.MaxRows Then
                            CacheItem.IsMaxRows = True
                            ' Example: MaxRows 500 and 620 rows give IsMaxRows True and keep the
                            ' first 500. MaxRows 0 with any rows makes CopyToDataTable throw on
                            ' the empty sequence, which ends in the general catch.
                            exportDT = exportDT.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        CacheItem.MasterData = exportDT

                        ' Added only after a successful fill, so a load that fails earlier never
                        ' enters the cache and the next call queries again.
                        CacheItemList.Add(CacheItem)

                        CacheItem.Finalise(compositeUserName, dbCallStartTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException
                        CacheItem.Finalise(compositeUserName, dbCallStartTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        CacheItem.Finalise(compositeUserName, dbCallStartTicks, Nothing, ex, Nothing, False)
                    Finally
                        If exportConn IsNot Nothing Then
                            exportConn.CloseConn()
                        End If
                        exportConn.Dispose()
                        exportDA.Dispose()
                    End Try

                    ' A failed load returns here without ApplyLinq and without the max-rows
                    ' handler.
                    If Not CacheItem.Success Then
                        Return CacheItem
                    End If
                End If

                If CacheItem.IsMaxRows Then
                    HandleDALIsMaxRows?.Invoke(CacheItem)
                End If

                ' Cache hits and fresh loads alike go through ApplyLinq with the request's own
                ' arguments and WebUID.
                Return CacheItem.ApplyLinq(TaxReturnID, TaxSelfEmploymentID, Expense_IsYes, HasExpense_IsCarAndTruck, WebUID)
            Finally
                ' Runs on every exit, including the early security and user-lookup returns, where
                ' the show delegate was never invoked.
                HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class
End Namespace
