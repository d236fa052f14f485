' Serves the rows of the usp_GetTaxInterest_USList procedure through an in-memory cache keyed by
' TaxReturnID. API.Get first drops expired entries from CacheItemList. It then looks for a live
' entry with a matching TaxReturnID. Only when none matches does it run the procedure with the
' parameters from CacheItem.SQLParameters, trim the result to MaxRows and add the new item to the
' list. Each outcome of a fill is reported through Finalise on the returned item, and the Fields
' module holds the result-set column names.
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxInterest_USList

    Public Class API

        ''' <summary>
        ''' Connection details supplied once at construction and used for every database fill in
        ''' Get.
        ''' </summary>
        Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Thread-safe store of cached results, shared by all calls on this API instance; Get
        ''' removes and re-adds items while sweeping, so their order in it changes.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxInterest_USList"

        ''' <summary>
        ''' True only when exactly one cached item has this ID, so no match and duplicate matches
        ''' both give False; IDs come from DateTime.Now.Ticks at fill time.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        Public Function [Get](Optional TaxReturnID As Nullable(Of Integer) = Nothing) As CacheItem

            ' Starts as a fresh item holding the requested TaxReturnID; a matching cached item
            ' replaces it, otherwise this item is filled and cached.
            Dim cacheItem As New CacheItem(TaxReturnID)

            cacheItem.ProcName = "usp_GetTaxInterest_USList"
            cacheItem.RootName = "TaxInterest_USList"
            cacheItem.RootDisplayName = "TaxInterest_USList"

            Dim customErrorMessage As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            ' The outer Finally hides the hourglass on every exit, including the early return
            ' after a failed fill.
            Try

                'Remove any expired items from the cache
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' TryTake removes one item and only unexpired ones are added back; with the
                    ' collection's default queue order, Count passes examine each item present at
                    ' the start once, e.g. three items with one expired leave two.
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

                    ' Ticks are 100-nanosecond units since year 1, used as the item's ID that
                    ' CacheExists tests.
                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxInterest_USList)
                    cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxInterest_USList)
                    cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxInterest_USList)

                    Dim conn As New Framework.Connection
                    Dim sqlCommand As SqlClient.SqlCommand
                    Dim sqlAdapter As New SqlClient.SqlDataAdapter
                    Dim sqlDataTable As New DataTable
                    Dim queryStartDateTicks As Long = DateTime.Now.Ticks

                    ' SQLParameters builds new SqlParameter objects on each read, so the list
                    ' stored here and the set added to the command are separate instances; a
                    ' SqlParameter can belong to only one collection.
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failed open is raised as an exception so the general Catch below
                        ' reports it.
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)
                        sqlCommand = New SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                        }
                        sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                        sqlAdapter.SelectCommand = sqlCommand

                        ' BeginLoadData suspends notifications, index upkeep and constraints
                        ' during Fill; EndLoadData re-applies them.
                        sqlDataTable.BeginLoadData()
                        sqlAdapter.Fill(sqlDataTable)
                        sqlDataTable.EndLoadData()

                        'Apply MaxRows
                        Dim actualRowCount = sqlDataTable.Rows.Count
                        ' Example: MaxRows 500 with 730 rows returned sets IsMaxRows and keeps the
                        ' first 500 rows in procedure order; if MaxRows were 0 and rows came back,
                        ' Take yields none and CopyToDataTable throws into the general Catch.
                        If actualRowCount > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            sqlDataTable = sqlDataTable.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
                        End If

                        cacheItem.MasterData = sqlDataTable

                        ' The item is cached before Finalise runs, so it is already visible to
                        ' other calls on this instance.
                        CacheItemList.Add(cacheItem)
                        cacheItem.Finalise(customErrorMessage, queryStartDateTicks, Nothing, Nothing, Nothing, False)

                    Catch sqlEx As SqlClient.SqlException
                        ' SqlException is caught first so Finalise gets it in its own argument
                        ' slot; any other exception goes to the slot before it.
                        cacheItem.Finalise(customErrorMessage, queryStartDateTicks, Nothing, Nothing, sqlEx, False)
                    Catch ex As Exception
                        cacheItem.Finalise(customErrorMessage, queryStartDateTicks, Nothing, ex, Nothing, False)
                    Finally
                        ' Closes and releases the connection and adapter whether or not the fill
                        ' succeeded.
                        conn?.CloseConn()
                        conn.Dispose()
                        sqlAdapter.Dispose()
                    End Try

                    ' A failed fill is returned at once, without raising the MaxRows handler.
                    If cacheItem.Success = False Then
                        Return cacheItem
                    End If

                End If

                ' Raised for cached and newly filled items alike whenever the stored data was
                ' truncated.
                If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

                Return cacheItem

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' Cache key compared in Get and the only parameter sent to the procedure.
        ''' </summary>
        Public Property TaxReturnID As Nullable(Of Integer)

        Public Sub New()
        End Sub

        Public Sub New(TaxReturnID As Nullable(Of Integer))
            Me.TaxReturnID = TaxReturnID
        End Sub

        ''' <summary>
        ''' Built anew on each read, passing TaxReturnID as an Int input parameter of the same name.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim listSqlParameter As New List(Of SqlClient.SqlParameter)
                listSqlParameter.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                Return listSqlParameter
            End Get
        End Property

        ''' <summary>
        ''' A separate list holding the parameters of a fresh SQLParameters read.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim listSqlParameter As New List(Of SqlClient.SqlParameter)
                listSqlParameter.AddRange(SQLParameters)
                Return listSqlParameter
            End Get
        End Property

    End Class

    Public Module Fields

        ''' <summary>
        ''' Column names of the procedure's result set, for reading MasterData rows by name.
        ''' </summary>
        Public BANKACCOUNTNO As String = "BANKACCOUNTNO"
        Public BANKNAME As String = "BANKNAME"
        Public CLIENTID As String = "CLIENTID"
        Public INTERESTAMT As String = "INTERESTAMT"
        Public TAXAMT As String = "TAXAMT"
        Public TAXINTERESTID As String = "TAXINTERESTID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TSJTYPENAME As String = "TSJTYPENAME"
        Public QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public FORM1099YNANSWERNAME As String = "FORM1099YNANSWERNAME"

    End Module

End Namespace
