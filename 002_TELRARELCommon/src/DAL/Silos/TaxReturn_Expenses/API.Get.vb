Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.TaxReturn_Expenses
Partial Public Class API

	''' <summary>
	''' <para>
	''' READ Unique NavigationKey for this DAL :RootName
	''' </para>
	''' </summary>
	Public Function [Get](
		Optional TaxReturnID As Integer? = Nothing,
		Optional WebUID As Integer? = Nothing
	) As CacheItem

		' Invokes event handler that shows the AppUIHost hourglass for the duration
		' Note that event handlers must be declared to use this
		' It allows the UI to hook up the hour glass event and not have to worry about cleaning it up

		Dim ReturnValue As New CacheItem(TaxReturnID)
		ReturnValue.ProcName = "usp_GetTaxReturn_Expenses"
		ReturnValue.RootName = "TaxReturn_Expenses"
		ReturnValue.RootDisplayName = "TDO"

		Dim CompositeUserName As String = Nothing

		' Set this to flag connectivity to the database
		TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

		' This Try has only a Finally. Exceptions from the user lookup or ApplyLinq reach the
		' caller, but the hourglass is still hidden.
		Try
			' With row security on, a call without WebUID returns at once without touching the
			' cache or the database.
			If TELRAREL.Common.Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
				ReturnValue.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
				Return ReturnValue
			End If

			' if there is WebUID is not valued, lookup the CompositeUserName for APS tracing
			' APS supports a mode where certain administrators can change the WebUID
			' to other users and all actions will thereafter be attributed to the new
			' WebUID. CompositeUserName (the account from which the new WebUID was
			' selected from must be traced in the CD audit trail
			If WebUID.HasValue Then
				Dim Result As Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
				' A failed user lookup ends the call. On success Rows(0) is read, so at least one
				' row is expected.
				If Not Result.Success Then
					ReturnValue.Finalise(CompositeUserName, Nothing, Result.ExtendedErrorMessage, Nothing, Nothing, False)
					Return ReturnValue
				End If
				CompositeUserName = Result.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
			End If

		' Clear all expired caches
		' Need to check that the cache item has not expired here
		' because due to concurrency in a webserver, it may have expired
		' since the check above, resulting in a call to the database

		For n = 1 To Me.CacheItemList.Count
			Dim taken As CacheItem = Nothing
			If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(taken)
		Next

		' Then try and find a cache match to get our
		' data from cache instead of the database
		' Ordered the newest first just in case there is multiple results returned.
		For Each item In Me.CacheItemList.OrderByDescending(Of DateTime)(Function(cached) cached.ExpiryDateTime)
			' Both branches match on TaxReturnID only, so a truncated IsMaxRows item is reused
			' like a complete one.
			If item.IsMaxRows Then
				' We have to match on every paramter that was set when we cached the item
				If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
					' All params match, so use the cache item instead of going to the database
					ReturnValue = item
					Exit For
				End If
			Else
				If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
					' All params match, so use the cache item instead of going to the database
					ReturnValue = item
					Exit For
				End If
			End If
		Next

		' Still Nothing means there was no cache hit, and ReturnValue is the fresh item built at
		' the top.
		If ReturnValue.MasterData Is Nothing Then

			' Set the UTC ticks, the query timeout and the SQLParameters
			ReturnValue.CacheItemID = DateTime.Now.Ticks
			ReturnValue.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_Expenses)
			ReturnValue.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_Expenses)
			ReturnValue.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_Expenses)

			' Create SQL connection and the adapter
			Dim Connection As Framework.Connection = New Framework.Connection
			Dim Command As SqlClient.SqlCommand
			Dim Adapter As New SqlClient.SqlDataAdapter
			Dim DataTable As New DataTable

			' This acts as the Audit Date Time for TDO data retrieval
			Dim SpanStart As Long = DateTime.Now.Ticks

			' Kept as its own list because a SqlParameter can belong to only one command, so the
			' command gets a second set from SQLParameters.
			ReturnValue.Parameters = ReturnValue.SQLParameters

			Try
				' Show hour glass
				TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

				' Set up DB connection
				If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Connection.ConnectionError)

				' Set up DB command to call stored procedure
				Command = New SqlClient.SqlCommand() With {.Connection = Connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ReturnValue.QueryTimeout, .CommandText = ReturnValue.ProcName}
				Command.Parameters.AddRange(ReturnValue.SQLParameters.ToArray)
				Adapter.SelectCommand = Command

				' Suspends notifications and constraint checks during Fill. EndLoadData turns them
				' back on and can throw if the loaded rows break a constraint.
				DataTable.BeginLoadData()

				Adapter.Fill(DataTable)

				DataTable.EndLoadData()

				' Check if we have maxrows
				If DataTable.Rows.Count > ReturnValue.MaxRows Then
					' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept and
					' the item is marked as truncated.
					ReturnValue.IsMaxRows = True
					' Get only the max amount of rows (maxrows)
					DataTable = DataTable.AsEnumerable.Take(ReturnValue.MaxRows).CopyToDataTable
				End If

				ReturnValue.MasterData = DataTable

				' The item is cached only after a successful fill, so a failed load is retried on
				' the next call. Callers get the copy from ApplyLinq, not this item.
				Me.CacheItemList.Add(ReturnValue)

				' Set audit trail parameters for data retrieval
				ReturnValue.Finalise(CompositeUserName, SpanStart, Nothing, Nothing, Nothing, False)

			Catch ex As SqlClient.SqlException

				' Set audit trail parameters for data retrieval
				ReturnValue.Finalise(CompositeUserName, SpanStart, Nothing, Nothing, ex, False)

			Catch ex As Exception

				' Set audit trail parameters for data retrieval
				ReturnValue.Finalise(CompositeUserName, SpanStart, Nothing, ex, Nothing, False)

			Finally

				If Connection IsNot Nothing Then
					Connection.CloseConn()
				End If
				Connection.Dispose()

				Adapter?.Dispose()
			End Try

			' Exit if error occured in cache load (I.e. Success = False), or there was no data
			' We can try to get from DB again later
			If Not ReturnValue.Success Then Return ReturnValue
		End If

		' Check for MaxRows special function if exists in HandshakeVars
		' Note that event handlers must be declared to use this
		If ReturnValue.IsMaxRows Then
			TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(ReturnValue)
		End If

		' Then do the LINQ queries
		Return ReturnValue.ApplyLinq(WebUID)

		Finally
			' Also runs on the early returns, which happen before the hourglass is shown.
			TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function


End Class
End Namespace
