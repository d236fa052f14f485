Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace DAL.Silos.TaxReturn_List

''' <summary>
''' Serves TaxReturn_List results. It reuses a cached entry when one fits the parameters and
''' otherwise runs the proc and caches the result.
''' </summary>
Public Class API

#Region " Declarations "

	Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

	''' <summary>
	''' Shared by every Get call. BlockingCollection allows concurrent adds and takes.
	''' </summary>
	Friend Property CacheItemList As BlockingCollection(Of TaxReturn_List.CacheItem)
	Friend Property CacheName As String

#End Region

#Region " Properties "

	''' <summary>
	''' Useful function to see if a search has been made on this cache
	''' </summary>
	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' False both when no item and when more than one item carries the id.
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property

#End Region

#Region " Methods "


    Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)

        ' Any derived cache and its recordsets must be instantiated here
        ' Initialise local variables
        CacheItemList = New BlockingCollection(Of TaxReturn_List.CacheItem)
		CacheName = "TaxReturn_List"

        ' Get credentials using known config values
        _appDbCredentials = appDbCredentials

    End Sub


	''' <summary>
	''' Cache items that can be compared with the parameters passed in - ensure type is nullable as no int datatype default would match all id values
	''' </summary>
	''' <returns>True if a row is returned</returns>
	Public Function [Get](
		Optional TaxYear As Integer? = Nothing,
 _
		Optional ClientID As Integer? = Nothing,
 _
		Optional FrontLoaderUID As Integer? = Nothing,
 _
		Optional TaxReturnTypeID As Integer? = Nothing,
 _
		Optional FilterTaxReturnStatusID As Integer? = Nothing,
 _
		Optional SalesPersonUID As Integer? = Nothing,
 _
		Optional OfficeID As Integer? = Nothing
		) As TaxReturn_List.CacheItem

		' MasterData stays Nothing unless a cached item replaces this one, which is how a cache
		' miss is detected below.
		Dim cacheItem As New TaxReturn_List.CacheItem(TaxYear, ClientID, FrontLoaderUID, TaxReturnTypeID, FilterTaxReturnStatusID, SalesPersonUID, OfficeID)
		cacheItem.ProcName = "usp_GetTaxReturn_List"
		cacheItem.RootName = "TaxReturn_List"
		cacheItem.RootDisplayName = "TaxReturn_List"

		' Optional Error return
		Dim ErrorMessage As String = Nothing

		' Record the time of this activity
		LastActivityDateTime = DateTime.Now

		' The Finally hides the busy indicator on every exit. This includes cache hits and the
		' early error return.
		Try

			' Remove any expired items from the cache
			For n = 1 To CacheItemList.Count
				Dim taken As TaxReturn_List.CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
			Next

            ' Any compatible cached data ?
            For Each item As TaxReturn_List.CacheItem In (From wItem In CacheItemList Order By wItem.ExpiryDateTime Descending)
                If item.IsMaxRows Then
                    ' A truncated entry may lack rows a broader query needs. It is reused only
                    ' when every parameter passes ExactMatch.
                    If ExactMatch(item.TaxYear, TaxYear) _
                   AndAlso ExactMatch(item.ClientID, ClientID) _
                   AndAlso ExactMatch(item.FrontLoaderUID, FrontLoaderUID) _
                   AndAlso ExactMatch(item.TaxReturnTypeID, TaxReturnTypeID) _
                   AndAlso ExactMatch(item.FilterTaxReturnStatusID, FilterTaxReturnStatusID) _
                   AndAlso ExactMatch(item.SalesPersonUID, SalesPersonUID) _
                   AndAlso ExactMatch(item.OfficeID, OfficeID) _
                       Then
                        cacheItem = item
                        Exit For
                    End If
                Else
                    ' For a full entry, a Nothing stored value acts as a wildcard, and ApplyLinq
                    ' narrows the rows on return.
                    If item.TaxYear Is Nothing OrElse ExactMatch(item.TaxYear, TaxYear) Then
                        If item.ClientID Is Nothing OrElse ExactMatch(item.ClientID, ClientID) Then
                            If item.FrontLoaderUID Is Nothing OrElse ExactMatch(item.FrontLoaderUID, FrontLoaderUID) Then
                                If item.TaxReturnTypeID Is Nothing OrElse ExactMatch(item.TaxReturnTypeID, TaxReturnTypeID) Then
                                    ' No wildcard here: ApplyLinq is not given
                                    ' FilterTaxReturnStatusID and cannot narrow by it.
                                    If ExactMatch(item.FilterTaxReturnStatusID, FilterTaxReturnStatusID) Then
                                        If item.SalesPersonUID Is Nothing OrElse ExactMatch(item.SalesPersonUID, SalesPersonUID) Then
                                            If item.OfficeID Is Nothing OrElse ExactMatch(item.OfficeID, OfficeID) Then
                                                cacheItem = item
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' SP Call if no matching cached data
            If cacheItem.MasterData Is Nothing Then

                ' Get the id (in process time) - we hopefully won't have two identical process requests in the same DateTime.Now.Ticks
                cacheItem.CacheItemID = DateTime.Now.Ticks

                ' Get the item values from cache new construct
                cacheItem.QueryTimeout = DataLayer.GetQueryTimeout(DALCacheNames.TaxReturn_List)
                cacheItem.CacheExpiryMins = DataLayer.GetCacheExpiryMins(DALCacheNames.TaxReturn_List)
                cacheItem.MaxRows = DataLayer.GetMaxRows(DALCacheNames.TaxReturn_List)
                Dim _connection As New TELRAREL.Common.DAL.Framework.Connection
                Dim _comm As Microsoft.Data.SqlClient.SqlCommand
                Dim _sqldataadapter As New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim SQLResultsDS As New DataTable
                ' Separate tick value used only to tag this query in Finalise.
                Dim _processId As Long = Date.Now.Ticks()
                cacheItem.Parameters = cacheItem.SQLParameters

                ' Failures are recorded by Finalise instead of being thrown. Callers check Success
                ' on the returned item.
                Try
                    ' Show user we are busy
                    ShowDALHourGlass?.Invoke()

                    ' Open Database Connection
                    If Not _connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(_connection.ConnectionError)

                    ' Create new sql command
                    _comm = New Microsoft.Data.SqlClient.SqlCommand() With {
                            .Connection = _connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                          }

                    ' Add SQL parameters
                    _comm.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    _sqldataadapter.SelectCommand = _comm

                    ' Call DB Proc
                    SQLResultsDS.BeginLoadData()
                    _sqldataadapter.Fill(SQLResultsDS)
                    SQLResultsDS.EndLoadData()

                    Dim lRowCount As Integer = SQLResultsDS.Rows.Count

                    ' Example: MaxRows 500 and 750 rows returned keeps the first 500 and sets
                    ' IsMaxRows. A MaxRows of Nothing means no limit.
                    If (cacheItem.MaxRows IsNot Nothing AndAlso lRowCount > cacheItem.MaxRows) Then
                        cacheItem.IsMaxRows = True
                        SQLResultsDS = SQLResultsDS.AsEnumerable().Take(cacheItem.MaxRows).CopyToDataTable()
                    End If

                    ' Load results into the cache
                    cacheItem.MasterData = SQLResultsDS
                    ' Only a successful fill is cached. A failed query leaves nothing behind to be
                    ' reused.
                    CacheItemList.Add(cacheItem)

                    ' Add an analytic for the search and we are done
                    cacheItem.Finalise(ErrorMessage, _processId, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SqlException goes in its own argument slot, separate from other exceptions.
                    cacheItem.Finalise(ErrorMessage, _processId, Nothing, Nothing, ex, False)

                Catch ex As Exception
                    cacheItem.Finalise(ErrorMessage, _processId, Nothing, ex, Nothing, False)


                Finally
                    ' Close connection
                    If _connection IsNot Nothing Then _connection.CloseConn()
                    _connection.Dispose()
                    _sqldataadapter.Dispose()
                End Try

                ' Any error ?
                If Not cacheItem.Success Then Return cacheItem

            End If

            ' Handle MaxRows
            If cacheItem.IsMaxRows Then
                ' The handler receives the cached, truncated item before the parameter filtering.
                HandleDALIsMaxRows?.Invoke(cacheItem)
            End If

            ' Cache hits and new queries both pass through this filtering before return.
            Return cacheItem.ApplyLinq(TaxYear, ClientID, FrontLoaderUID, TaxReturnTypeID, SalesPersonUID, OfficeID)

        Finally

            ' Show user we are no longer busy
            HideDALHourGlass?.Invoke()

        End Try

	End Function

#End Region

End Class

End Namespace
