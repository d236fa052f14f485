' Gives access to the TaxDividend data. Get first drops expired entries from an in-memory cache of
' earlier results. It then reuses the newest entry whose key matches, or else runs
' usp_GetTaxDividend and caches the rows it gets back. Finally it passes the result through
' ApplyLinq to apply row security. Delete checks the web user, then role security, then row
' security. It takes a snapshot of the record for the change log, runs usp_DeleteTaxDividend, and
' expires related caches. Both methods record the last activity time and bracket their work with
' the hour-glass delegates. The hide delegate sits in an outer Finally so it runs on every return
' path.
Imports Microsoft.Data

Namespace DAL.Silos.TaxDividend

	Public Class API

		''' <summary>
		''' These are the server, database and login used to open every connection in this class.
		''' </summary>
		Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
		''' <summary>
		''' Thread-safe store of loaded results, shared by all calls on this instance. Get adds to
		''' it and prunes it.
		''' </summary>
		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "TaxDividend"
		''' <summary>
		''' Default property that is True only when exactly one cached item has this ID; zero
		''' matches or duplicate matches both give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

		''' <summary>Initialise the Data Access API for the TaxDividend Silo.</summary>
		Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>Retrieves a TaxDividend cache object.</summary>
		''' <param name="WebUID">The database ID of the current user, when logged-in via the web interface.</param>
		Public Function [Get](Optional TaxDividendID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
			'CacheItem initialisation.
			Dim returnCacheItem As New CacheItem(TaxDividendID)
			returnCacheItem.ProcName = "usp_GetTaxDividend"
			returnCacheItem.RootName = "TaxDividend"
			returnCacheItem.RootDisplayName = "TaxDividend"
			' Stays Nothing unless a WebUID resolves to a user name.
			Dim DBWebUserName As String = Nothing

			'Set the last activity date
			TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

			' This outer Try exists so the Finally that hides the hour glass also runs after the
			' early returns below.
			Try
				'Disallow if webuser and NO row security flag
				If TELRAREL.Common.Helpers.RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
					' With row security on and no web user, the method returns without touching
					' the database; the last argument to Finalise is True only on this path.
					returnCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return returnCacheItem
				End If

				'Row security - Validate username
				If WebUID IsNot Nothing Then
					Dim results = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not results.Success Then
						returnCacheItem.Finalise(DBWebUserName, Nothing, results.ExtendedErrorMessage, Nothing, Nothing, False)
						Return returnCacheItem
					Else
						' The user name is read from the first row of the security lookup and
						' passed to every later Finalise call.
						DBWebUserName = results.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
					End If
				End If

				'Remove all expired items from the cache queue. Whats left is a list of valid cache items
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next

				'Find the matching cache item in the queue, in the correct sort order (descending)
				For Each item In (From i As CacheItem In CacheItemList Order By i.ExpiryDateTime Descending)
					If item.IsMaxRows Then
						' Matching uses ExactMatch on TaxDividendID, so a truncated result is
						' reused only for the same key.
						If Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxDividendID, TaxDividendID) Then Continue For
						returnCacheItem = item
						Exit For
					End If

					If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxDividendID, TaxDividendID) Then
						' returnCacheItem now points at the cached instance itself. ApplyLinq at
						' the end returns a new item, so the caller never gets the shared one.
						returnCacheItem = item
						Exit For
					End If
				Next

				'Matching cache item NOT found, Get data from the database.
				If returnCacheItem.MasterData Is Nothing Then
					' The current tick count serves as the cache entry ID.
					returnCacheItem.CacheItemID = (DateTime.Now.Ticks)
					returnCacheItem.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxDividend)
					returnCacheItem.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxDividend)
					' The timeout, expiry and row cap for this procedure all come from the data
					' layer settings.
					returnCacheItem.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxDividend)
					Dim connection As New DAL.Framework.Connection
					'Declarations
					Dim cmd As SqlClient.SqlCommand
					Dim adoDotNetAdapter As New SqlClient.SqlDataAdapter
					Dim table As New DataTable
					' The timestamp is taken before the query runs and is passed to Finalise.
					Dim CacheItemTicks As Long = (DateTime.Now.Ticks)

					'Add parameters to the CacheItem
					returnCacheItem.Parameters = returnCacheItem.SQLParameters
					Try
						'Show Hour Glass if specified in passed delegate
						TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

						'Open database connection and send query
						If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)

						cmd = New SqlClient.SqlCommand() With {
						  .Connection = connection.Conn,
						  .CommandType = CommandType.StoredProcedure,
						  .CommandTimeout = returnCacheItem.QueryTimeout,
						  .CommandText = returnCacheItem.ProcName}

						' A fresh list is built here rather than reusing Parameters. A
						' SqlParameter can belong to only one command's collection at a time.
						cmd.Parameters.AddRange(returnCacheItem.SQLParameters.ToArray)

						adoDotNetAdapter.SelectCommand = cmd
						' BeginLoadData suspends notifications, index upkeep and constraints
						' during Fill, and EndLoadData turns them back on.
						table.BeginLoadData()
						adoDotNetAdapter.Fill(table)
						table.EndLoadData()
						' Results are cut to the row cap and flagged. For example, with MaxRows
						' 500 and 620 rows returned, the first 500 are kept and IsMaxRows is set
						' to True.
						If table.Rows.Count > returnCacheItem.MaxRows Then
							returnCacheItem.IsMaxRows = True
							table = table.AsEnumerable.Take(returnCacheItem.MaxRows).CopyToDataTable
						End If

						'Add the data to the CacheItem.
						returnCacheItem.MasterData = table
						'Add returnCacheItem to the list
						CacheItemList.Add(returnCacheItem)
						'Update objCacheItem state
						returnCacheItem.Finalise(DBWebUserName, CacheItemTicks, Nothing, Nothing, Nothing, False)

					Catch ex As SqlClient.SqlException
						' SQL errors and other errors go to different Finalise arguments. The item
						' is added to the cache only when no exception happened.
						returnCacheItem.Finalise(DBWebUserName, CacheItemTicks, Nothing, Nothing, ex, False)
					Catch ex As Exception
						returnCacheItem.Finalise(DBWebUserName, CacheItemTicks, Nothing, ex, Nothing, False)
					Finally
						' Closing and disposing happen here whether or not the query succeeded.
						If connection IsNot Nothing Then connection.CloseConn()
						connection.Dispose()
						adoDotNetAdapter.Dispose()
					End Try

					'Return early if error
					If returnCacheItem.Success = False Then Return returnCacheItem
				End If

				'If the result is maxed then handle this scenario
				If returnCacheItem.IsMaxRows Then TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(returnCacheItem)

				'Row Security
				Return returnCacheItem.ApplyLinq(WebUID)

			Finally
				'Hide the Hour Glass if specified in passed delegate
				TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function

		''' <summary>Deletes a row from the TaxDividend table of the Database</summary>
		''' <param name="WebUID">The database ID of the current user, when logged-in via the web interface.</param>
		''' <param name="ClientID">Must match the ClientID of the Record</param>
		Public Function Delete(TaxDividendID As Integer?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As DAL.Framework.ProcResult
			'Create the parameters.
			Dim cmdParameters As New List(Of SqlClient.SqlParameter)
			Dim WebUserName As String = Nothing
			' Starts from the global change-log setting; a web user's own HASCHANGELOG flag
			' replaces it below.
			Dim HasChangeLog As Boolean = TELRAREL.Common.Helpers.RENNONOR.HasChangeLog

			'Set the last activity date
			TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

			Try
				cmdParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxDividendID", SqlDbType.Int, ParameterDirection.Input, TaxDividendID))
				' WebUID is passed to the delete procedure as well as used for the checks here.
				cmdParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

				' Despite its name, this is a ProcResult, not a CacheItem.
				Dim returnCacheItem = New DAL.Framework.ProcResult() With {.ProcName = "usp_DeleteTaxDividend", .RootName = "TaxDividend",
																		   .Parameters = cmdParameters, .ProcType = Constants.Enums.ProcType.DELETE}

				'Disallow if webuser and NO row security flag
				If TELRAREL.Common.Helpers.RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
					returnCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return returnCacheItem
				End If

				'Authenticate user and row security
				If WebUID IsNot Nothing Then
					Dim results = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not results.Success Then
						returnCacheItem.Finalise(WebUserName, Nothing, results.ExtendedErrorMessage, Nothing, Nothing, False)
						Return returnCacheItem
					Else
						WebUserName = results.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
						HasChangeLog = results.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
					End If

					'check role security
					results = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, results.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
					If Not results.Success Then
						returnCacheItem.Finalise(WebUserName, Nothing, results.ExtendedErrorMessage, Nothing, Nothing, False)
						Return returnCacheItem
					Else
						'Validate role security 
						If TELRAREL.Common.Helpers.GeneralHelpers.IsEmpty(results.Data) Then
							returnCacheItem.Finalise(WebUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
							Return returnCacheItem
						End If
					End If

					'Check row security
					results = TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
					If Not results.Success Then
						returnCacheItem.Finalise(WebUserName, Nothing, results.ExtendedErrorMessage, Nothing, Nothing, False)
						Return returnCacheItem
					Else
						'Validate row security 
						If TELRAREL.Common.Helpers.GeneralHelpers.IsEmpty(results.Data) Then
							returnCacheItem.Finalise(WebUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
							Return returnCacheItem
						End If
					End If
				End If

				'Show Hour Glass if specified in passed delegate
				TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

				'Get parent field values if required for audit trail
				Dim changeLogHelper As DAL.Helpers.ChangeLogHelper = New DAL.Helpers.ChangeLogHelper(False, True, False)
				Dim OriginalDataSet As CacheItem = Nothing
				Dim Parent_REFID_Value As Integer? = Nothing
				Dim Parent_REFID_FullName As String = Nothing
				Dim original_TAXDIVIDENDID As Integer? = Nothing
				If HasChangeLog Then
					' The record is read before it is deleted, so the change log can describe what
					' was removed.
					OriginalDataSet = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend.Get(TaxDividendID, WebUID)
					If Not OriginalDataSet.Success Then
						returnCacheItem.Finalise(Nothing, Nothing, OriginalDataSet.ExtendedErrorMessage, Nothing, Nothing, False)
						Return returnCacheItem
					Else
						' SafeRows with ?. yields Nothing when no row comes back, instead of
						' throwing.
						Parent_REFID_Value = TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(OriginalDataSet.Data, 0)?.Field(Of Integer?)(TAXRETURNID)
						' The parent's full name is looked up only when a parent TaxReturnID
						' exists.
						If Parent_REFID_Value IsNot Nothing Then Parent_REFID_FullName = TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(Parent_REFID_Value, WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
						'Set record values in the change log helper to detect changes (if any).
						If TELRAREL.Common.Helpers.GeneralHelpers.IsNotEmpty(OriginalDataSet.Data) Then
							' Kept outside this block because the ChangeLog.Save call after the
							' delete needs it.
							original_TAXDIVIDENDID = OriginalDataSet.Data.Rows(0).Field(Of Integer?)(Fields.TAXDIVIDENDID)
							Dim original_TAXRETURNID As Integer? = OriginalDataSet.Data.Rows(0).Field(Of Integer?)(TAXRETURNID)
							Dim original_PAYERNAME As String = OriginalDataSet.Data.Rows(0).Field(Of String)(PAYERNAME)
							Dim original_TSJTYPEID As Integer? = OriginalDataSet.Data.Rows(0).Field(Of Integer?)(TSJTYPEID)
							Dim original_COUNTRYID As Integer? = OriginalDataSet.Data.Rows(0).Field(Of Integer?)(COUNTRYID)
							Dim original_CURRENCYID As Integer? = OriginalDataSet.Data.Rows(0).Field(Of Integer?)(CURRENCYID)
							Dim original_DIVIDENDAMT As Decimal? = OriginalDataSet.Data.Rows(0).Field(Of Decimal?)(DIVIDENDAMT)
							Dim original_TAXAMT As Decimal? = OriginalDataSet.Data.Rows(0).Field(Of Decimal?)(TAXAMT)
							' Every Compare passes Nothing as the new value, because the row is
							' going away. The lookup fields also pass a display name.
							changeLogHelper.Compare("TaxDividendID", Nothing, original_TAXDIVIDENDID, Nothing, Nothing, False)
							changeLogHelper.Compare("TaxReturnID", Nothing, original_TAXRETURNID, Nothing, Nothing, False)
							changeLogHelper.Compare("Payer Name", Nothing, original_PAYERNAME, Nothing, Nothing, False)
							' The TSJType, Country and Currency names are fetched only for
							' non-null IDs, so a null ID makes no lookup call.
							changeLogHelper.Compare("Recipent", Nothing, original_TSJTYPEID, Nothing, If(original_TSJTYPEID Is Nothing, Nothing, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TSJType.Get(original_TSJTYPEID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME)), False)
							changeLogHelper.Compare("Country", Nothing, original_COUNTRYID, Nothing, If(original_COUNTRYID Is Nothing, Nothing, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Country.Get(original_COUNTRYID, False, False, False, WebUID).Data, 0)?.Field(Of String)(Country.Fields.COUNTRYNAME)), False)
							changeLogHelper.Compare("Currency", Nothing, original_CURRENCYID, Nothing, If(original_CURRENCYID Is Nothing, Nothing, TELRAREL.Common.Helpers.GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Currency.Get(original_CURRENCYID, False, False, WebUID).Data, 0)?.Field(Of String)(Currency.Fields.CURRENCYCODE)), False)
							changeLogHelper.Compare("Dividend Amt", Nothing, original_DIVIDENDAMT, Nothing, Nothing, False)
							changeLogHelper.Compare("Tax Withheld", Nothing, original_TAXAMT, Nothing, Nothing, False)
						End If
					End If
				End If

				Dim connection As New DAL.Framework.Connection

				' One timestamp is used for every Finalise below.
				Dim TaskTimeStamp As Long = DateTime.Now.Ticks
				Try
					'Open database connection and send delete command
					If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)
					Dim cmd = New SqlClient.SqlCommand() With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxDividend), .CommandText = returnCacheItem.ProcName}
					cmd.Parameters.AddRange(cmdParameters.ToArray)
					cmd.ExecuteNonQuery()

					'Update the cachebust records
					If Not TELRAREL.Common.Helpers.RENNONOR.IsWeb Then
						TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxDividend)
					End If

					' AndAlso keeps OriginalDataSet from being read when change logging is off and
					' the snapshot was never loaded. No entry is written if the record was not
					' found.
					If HasChangeLog AndAlso TELRAREL.Common.Helpers.GeneralHelpers.IsNotEmpty(OriginalDataSet.Data) Then
						TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing, Constants.Enums.ChangeLogType.D, changeLogHelper.ChangeText, original_TAXDIVIDENDID, OriginalDataSet.Data.Rows(0).Field(Of String)(TaxDividend.Fields.TAXDIVIDENDFULLNAME), Parent_REFID_Value, Parent_REFID_FullName, Constants.Enums.DBChangeLogKey.TaxDividend, WebUID, Nothing, Nothing)
					End If

					'Update the returnCacheItem state
					returnCacheItem.Finalise(WebUserName, TaskTimeStamp, Nothing, Nothing, Nothing, False)

				Catch ex As SqlClient.SqlException
					returnCacheItem.Finalise(WebUserName, TaskTimeStamp, Nothing, Nothing, ex, False)
				Catch ex As Exception
					returnCacheItem.Finalise(WebUserName, TaskTimeStamp, Nothing, ex, Nothing, False)
				Finally
					' Related caches are expired in the Finally, so this happens after success and
					' after failure alike.
					CacheExpiry.ExpireDeleteRelatedCache()
					If connection IsNot Nothing Then connection.CloseConn()
					connection.Dispose()
				End Try

				'Return the cache item
				Return returnCacheItem
			Finally
				'Hide the Hour Glass if specified in passed delegate
				TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function

	End Class

End Namespace
