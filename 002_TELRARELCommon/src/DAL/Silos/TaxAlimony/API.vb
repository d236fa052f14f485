' Reads tax alimony records through a stored procedure backed by an in-memory cache, and deletes
' records after permission checks, with an optional change log. Get rejects calls that need a user
' but lack one, resolves the user's composite name and drops expired cache entries. It then serves
' a matching cached table, or fills one from the database and caches it. Every successful result
' passes through ApplyLinq, so callers receive a filtered copy. Delete checks role and row
' security, snapshots the record through Get before deleting it, writes the change log after a
' successful delete, and always clears the related caches.
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.TaxAlimony
	Public Class API

#Region "Private vars"

		''' <summary>
		''' Holds the connection details used each time Get or Delete opens a connection. It is set
		''' once in the constructor.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Adding to Cache"

		'Provides a cache in memory

		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

#End Region

#Region "Cache Name"

		'Holds the cacheName key for cache entries

		Friend Property CacheName As String = "TaxAlimony"

#End Region

#Region "CacheExists"

		'Checks to see if an item is already present in the cache

		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one cached entry carries the given ID. Both zero matches
				' and duplicate IDs give False.
				Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

#End Region

#Region "Construtor"

		Public Sub New(appDbCredentials As AppDBCredentials)

			_appDbCredentials = appDbCredentials
		End Sub

#End Region

#Region "Get"

		Public Function [Get](Optional TaxAlimonyID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

			' Starts as an empty item keyed on the requested ID. It is replaced by a cache hit, or
			' on a miss it becomes the entry that is filled and cached.
			Dim result As New CacheItem(TaxAlimonyID)
			result.ProcName = "usp_GetTaxAlimony"
			result.RootName = "TaxAlimony"
			result.RootDisplayName = "TaxAlimony"

			Dim compositeUserName As String = Nothing

			RENNONOR.LastActivityDateTime = Date.Now

			Try

				' With row security on, a call without a user is finalised at once, with only the
				' last flag set. It never reaches the cache or the database.
				If (RENNONOR.IsRowSecurity AndAlso WebUID.HasValue = False) Then
					result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return result
				End If

				If WebUID.HasValue Then
					Dim webUserCache As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If webUserCache.Success = False Then
						result.Finalise(compositeUserName, Nothing, webUserCache.ExtendedErrorMessage, Nothing, Nothing, False)
						Return result
					End If

					' The composite user name is passed to every later Finalise call in this
					' method.
					compositeUserName = webUserCache.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
				End If

				'Remegr expired items (its an optimisation, We still need to test for expiry)
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					' Each pass takes one entry and re-adds it only while its expiry is still in
					' the future. Entries whose expiry has passed are dropped from the list.
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				'Find available item in cache
				For Each item In (From itm In CacheItemList Order By itm.ExpiryDateTime Descending)

					' Entries are scanned in descending expiry order, so among several entries for
					' the same TaxAlimonyID the one with the latest expiry is returned.
					If item.IsMaxRows Then
						If GeneralHelpers.ExactMatch(item.TaxAlimonyID, TaxAlimonyID) Then
							result = item
							Exit For
						End If
					Else
						If GeneralHelpers.ExactMatch(item.TaxAlimonyID, TaxAlimonyID) Then
							result = item
							Exit For
						End If
					End If
				Next

				'If nothing is found, we must go to the database
				If result.MasterData Is Nothing Then

					'Create a unique cacheItemID for lookup
					result.CacheItemID = Date.Now.Ticks

					'Get settings from DBWebCacheExpiry
					result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxAlimony)
					' Timeout, expiry minutes and the row cap are looked up per stored procedure
					' from the data layer rather than fixed here. The tick count assigned just
					' above serves as the new entry's lookup ID.
					result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxAlimony)
					result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxAlimony)

					'Do call to db
					Dim conn As New Connection
					Dim cmd As SqlClient.SqlCommand
					Dim da As New SqlClient.SqlDataAdapter
					Dim dt As New DataTable
					' The tick count taken before the query is passed to Finalise as the start
					' time.
					Dim startTime As Long = Date.Now.Ticks

					'Set the parameters to the master list
					result.Parameters = result.SQLParameters

					Try

						' The busy indicator is raised only on a cache miss. The outer Finally
						' hides it on every path, including the early returns.
						RENNONOR.ShowDALHourGlass?.Invoke()

						'Open the connection
						If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
							' A failed open becomes an exception, so the general catch below
							' finalises the result with the connection error.
							Throw New Exception(conn.ConnectionError)
						End If

						cmd = New SqlClient.SqlCommand
						With cmd
							.Connection = conn.Conn
							.CommandType = CommandType.StoredProcedure
							.CommandTimeout = result.QueryTimeout
							.CommandText = result.ProcName
						End With
						cmd.Parameters.AddRange(result.SQLParameters.ToArray())

						da.SelectCommand = cmd

						' BeginLoadData suspends notifications, index maintenance and constraints
						' while Fill runs; EndLoadData restores them.
						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()

						Dim lastIndex As Integer = dt.Rows.Count
						' For example, with MaxRows 500 and 620 returned rows, the item is flagged
						' IsMaxRows and keeps only the first 500. Exactly 500 rows are kept whole
						' and the item is not flagged.
						If lastIndex > result.MaxRows Then
							result.IsMaxRows = True
							dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
						End If

						result.MasterData = dt
						' The entry is cached only after the query and any truncation have
						' succeeded. An exception before this point leaves the cache unchanged.
						CacheItemList.Add(result)

						result.Finalise(compositeUserName, startTime, Nothing, Nothing, Nothing, False)

					Catch sqlEx As SqlClient.SqlException

						result.Finalise(compositeUserName, startTime, Nothing, Nothing, sqlEx, False)

					Catch ex As Exception

						result.Finalise(compositeUserName, startTime, Nothing, ex, Nothing, False)

					Finally

						If Not conn Is Nothing Then conn.CloseConn()
						conn.Dispose()
						da.Dispose()

					End Try

					' On failure the result is returned as it stands, skipping the max-rows
					' handler and ApplyLinq.
					If result.Success = False Then Return result

				End If

				If result.IsMaxRows Then
					' This also fires for cache hits, because IsMaxRows is stored on the cached
					' entry.
					RENNONOR.HandleDALIsMaxRows?.Invoke(result)
				End If

				' Callers get a new CacheItem with its own table rather than the cached instance.
				Return result.ApplyLinq(WebUID)

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

#End Region

#Region "Delete"

		''' <summary>
		''' ClientID is used only for the row-security check and is not sent to the stored
		''' procedure.
		''' </summary>
		Public Function Delete(TaxAlimonyID As Integer?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult

			Dim alimonyID As Integer? = Nothing

			Dim cmdParameters As New List(Of SqlClient.SqlParameter)

			Dim userCompositeName As String = Nothing
			Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
			RENNONOR.LastActivityDateTime = Date.Now

			Try

				'Add Parameters
				cmdParameters.Add(ParameterHelper.CreateParameter("TaxAlimonyID", SqlDbType.Int, ParameterDirection.Input, TaxAlimonyID))
				cmdParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

				Dim result As New ProcResult With {
					.ProcName = "usp_DeleteTaxAlimony",
					.RootName = "TaxAlimony",
					.Parameters = cmdParameters,
					.ProcType = ProcType.DELETE
				}

				If RENNONOR.IsRowSecurity AndAlso WebUID.HasValue = False Then
					result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return result
				End If

				If WebUID.HasValue Then
					Dim WebUserCache = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If WebUserCache.Success = False Then
						result.Finalise(userCompositeName, Nothing, WebUserCache.ExtendedErrorMessage, Nothing, Nothing, False)
						Return result
					End If

					userCompositeName = WebUserCache.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
					' When WebUID is given, the user's own change-log setting replaces
					' RENNONOR.HasChangeLog.
					hasChangeLog = WebUserCache.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

					' For the role check, the lookup passes 561 together with the user's role ID.
					' An empty table means the role may not change this data.
					WebUserCache = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, WebUserCache.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
					If WebUserCache.Success = False Then
						result.Finalise(userCompositeName, Nothing, WebUserCache.ExtendedErrorMessage, Nothing, Nothing, False)
						Return result
					End If

					If GeneralHelpers.IsEmpty(WebUserCache.Data) Then
						result.Finalise(userCompositeName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
						Return result
					End If

					' For the row check, an empty result for this ClientID and user refuses the
					' delete.
					WebUserCache = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
					If WebUserCache.Success = False Then
						result.Finalise(userCompositeName, Nothing, WebUserCache.ExtendedErrorMessage, Nothing, Nothing, False)
						Return result
					End If

					If GeneralHelpers.IsEmpty(WebUserCache.Data) Then
						result.Finalise(userCompositeName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
						Return result
					End If

				End If

				' The busy indicator is shown only after every permission check passes. The outer
				' Finally still hides it when a check returned early.
				RENNONOR.ShowDALHourGlass?.Invoke()

				'Build up the chastngelog if needed
				Dim changeLog As New ChangeLogHelper(False, True, False)
				Dim oldValues As CacheItem = Nothing
				Dim taxReturnID As Integer? = Nothing
				Dim taxRetName As String = Nothing

				If hasChangeLog Then

					' This reads through this silo's own Get, which may be served from cache. It
					' has to run before the delete, because the delete removes the row and its
					' Finally clears that cache.
					oldValues = RENNONOR.DataLayer.TaxAlimony.Get(TaxAlimonyID, WebUID)
					If oldValues.Success = False Then
						result.Finalise(Nothing, Nothing, oldValues.ExtendedErrorMessage, Nothing, Nothing, False)
						Return result
					End If

					taxReturnID = GeneralHelpers.SafeRows(oldValues.Data, 0)?.Field(Of Integer?)(Fields.TAXRETURNID)
					If taxReturnID.HasValue Then
						' The tax return name labels the change log entry. A missing row gives
						' Nothing through SafeRows and the null-conditional.
						taxRetName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(taxReturnID, WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
					End If

					If GeneralHelpers.IsNotEmpty(oldValues.Data) Then

						With oldValues.Data.Rows(0)
							alimonyID = .Field(Of Integer?)(Fields.TAXALIMONYID)
							Dim oldTaxReturnID As Integer? = .Field(Of Integer?)(Fields.TAXRETURNID)
							Dim oldPaidByID As Integer? = .Field(Of Integer?)(Fields.TSJTYPEID)
							Dim oldCurrencyID As Integer? = .Field(Of Integer?)(Fields.CURRENCYID)
							Dim oldAmount As Decimal? = .Field(Of Decimal?)(Fields.ALIMONYAMT)
							Dim oldDate As Date? = .Field(Of Date?)(Fields.AGREEMENTDATE)
							Dim oldSSN As String = .Field(Of String)(Fields.SOCIALSECURITYNO)
							' Each Compare pairs the old value with Nothing as the new value, so
							' the log records each field's value before deletion. Paid By and
							' Currency also carry their looked-up display names.
							changeLog.Compare("TaxAlimonyID", Nothing, alimonyID, Nothing, Nothing, False)
							changeLog.Compare("TaxReturnID", Nothing, oldTaxReturnID, Nothing, Nothing, False)
							changeLog.Compare("Paid By", Nothing, oldPaidByID, Nothing, If(oldPaidByID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(oldPaidByID, False, WebUID).Data, 0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), False)
							changeLog.Compare("Currency", Nothing, oldCurrencyID, Nothing, If(oldCurrencyID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(oldCurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), False)
							changeLog.Compare("Alimony Amt", Nothing, oldAmount, Nothing, Nothing, False)
							changeLog.Compare("Agreement Date", Nothing, oldDate, Nothing, Nothing, True)
							changeLog.Compare("Recipent SSN", Nothing, oldSSN, Nothing, Nothing, False)
						End With

					End If

				End If

				'Do call to db
				Dim conn As New Connection
				Dim cmd As SqlClient.SqlCommand
				Dim startTime As Long = Date.Now.Ticks

				Try

					If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
						Throw New Exception(conn.ConnectionError)
					End If

					cmd = New SqlClient.SqlCommand
					With cmd
						.Connection = conn.Conn
						.CommandType = CommandType.StoredProcedure
						' The delete procedure's own timeout setting is used, not the one used by
						' Get.
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxAlimony)
						.CommandText = result.ProcName
					End With
					cmd.Parameters.AddRange(cmdParameters.ToArray())

					cmd.ExecuteNonQuery()

					If RENNONOR.IsWeb = False Then
						' Outside the web host, a DBWebCacheExpiry entry keyed by the delete
						' procedure is saved.
						RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxAlimony)
					End If

					' The change log is written only after ExecuteNonQuery has succeeded. AndAlso
					' keeps oldValues from being read when no change log was prepared.
					If hasChangeLog AndAlso GeneralHelpers.IsNotEmpty(oldValues.Data) Then
						RENNONOR.DataLayer.ChangeLog.Save(Nothing, Constants.Enums.ChangeLogType.D, changeLog.ChangeText, alimonyID, oldValues.Data.Rows(0).Field(Of String)(Fields.ALIMONYFULLNAME), taxReturnID, taxRetName, Constants.Enums.DBChangeLogKey.TaxAlimony, WebUID, Nothing, Nothing)
					End If

					result.Finalise(userCompositeName, startTime, Nothing, Nothing, Nothing, False)

				Catch sqlEx As SqlClient.SqlException
					result.Finalise(userCompositeName, startTime, Nothing, Nothing, sqlEx, False)
				Catch ex As Exception
					result.Finalise(userCompositeName, startTime, Nothing, ex, Nothing, False)
				Finally

					' This runs on success and failure alike, so the related caches are cleared
					' after every delete attempt that reaches the database step.
					CacheExpiry.ExpireDeleteRelatedCache()

					If Not conn Is Nothing Then conn.CloseConn()
					conn.Dispose()

				End Try

				Return result

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

#End Region

	End Class
End Namespace
