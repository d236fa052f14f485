' Reads, saves and deletes self-employment vehicle records through stored procedures, with reads
' going through a per-instance cache. Get removes expired entries from the BlockingCollection and
' reuses the entry with the latest expiry whose vehicle ID matches. Otherwise it queries
' usp_GetTaxSelfEmploymentVehicle, caps the rows at the configured limit, caches the table and
' filters it through ApplyLinq. Save and Delete follow the same order: build parameters, stop when
' row security is on without a WebUID, check the user's role and row permissions, capture prior
' values for the change log, run the procedure, then expire related cache. Get, Save and Delete
' each stamp RENNONOR.LastActivityDateTime on entry and invoke the hide-hourglass callback in an
' outer Finally.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports System.Linq
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxSelfEmploymentVehicle
	Public Class API

		''' <summary>
		''' Get prunes, searches and appends to this collection, and CacheExists reads it. Its items
		''' carry the master table of each earlier query, keyed by the vehicle ID they were fetched
		''' for.
		''' </summary>
		Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "TaxSelfEmploymentVehicle"


		''' <summary>
		''' Default property, so an instance can be indexed directly as api(id). It is True only
		''' when exactly one cached item has that CacheItemID, which Get sets from Date.Now.Ticks
		''' when it caches a fresh query.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		''' <summary>
		''' Supplies the server, database and login that Get, Save and Delete pass to
		''' Connection.OpenConn. A connection is opened per call and closed in that call's Finally.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub


		Public Function [Get](
			Optional TaxSelfEmploymentVehicleID As Integer? = Nothing,
			Optional WebUID As Integer? = Nothing
		) As CacheItem
			' This new item is returned if no cached entry matches. The search loop below replaces
			' it with the cached instance when one is found, so the MasterData check that follows
			' tells a cache hit from a miss.
			Dim CacheItem As CacheItem = New CacheItem(TaxSelfEmploymentVehicleID)
			CacheItem.ProcName = "usp_GetTaxSelfEmploymentVehicle"
			CacheItem.RootName = "TaxSelfEmploymentVehicle"
			CacheItem.RootDisplayName = "TaxSelfEmploymentVehicle"

			Dim CompositeUserName As String = Nothing

			RENNONOR.LastActivityDateTime = Date.Now
			Try

				' With row security on, a call without a WebUID returns at once, before the user
				' lookup, the cache and the database. This is the only path that passes True as
				' the last Finalise argument.
				If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
					CacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return CacheItem
				End If

				If WebUID IsNot Nothing Then
					Dim UserCacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)
					If Not UserCacheItem.Success Then
						CacheItem.Finalise(CompositeUserName, Nothing, UserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
						Return CacheItem
					End If
					' Reads Rows(0) directly, so a successful user lookup is expected to return at
					' least one row.
					CompositeUserName = UserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
				End If

				' remove old items
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					' Count is read once when the loop starts, so each item present at that point
					' is taken once and put back only if it has not expired. With three items, one
					' of them past ExpiryDateTime, two remain afterwards. If TryTake finds the
					' collection empty, that pass does nothing.
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				' find an item in cache that matches our criteria
				For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
					' Items are checked in descending ExpiryDateTime order, so the newest match
					' wins. Truncated and complete entries are matched by the same ExactMatch test
					' on the vehicle ID.
					If cachedItem.IsMaxRows Then
						' item could be incomplete
						If GeneralHelpers.ExactMatch(cachedItem.TaxSelfEmploymentVehicleID, TaxSelfEmploymentVehicleID) Then
							CacheItem = cachedItem
							Exit For
						End If
					Else
						' this is a complete master list from the DB
						If GeneralHelpers.ExactMatch(cachedItem.TaxSelfEmploymentVehicleID, TaxSelfEmploymentVehicleID) Then
							CacheItem = cachedItem
							Exit For
						End If
					End If
				Next

				' if no cache item has been found, then get the item from the DB:
				If CacheItem.MasterData Is Nothing Then

					' Reached on a cache miss. The Ticks value becomes the item's identity for
					' CacheExists. The timeout, expiry minutes and row limit are all looked up per
					' procedure from the data layer.
					CacheItem.CacheItemID = Date.Now.Ticks
					CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentVehicle)
					CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentVehicle)
					CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentVehicle)

					Dim con As Connection = New Connection
					Dim com As SqlCommand
					Dim oData As SqlDataAdapter = New SqlDataAdapter
					Dim dt As DataTable = New DataTable

					Dim t1 As Long = Date.Now.Ticks

					' Parameters keeps the same SQLParameters set that is added to the command
					' below, so the cached item records the arguments it was fetched with.
					CacheItem.Parameters = CacheItem.SQLParameters
					Try

						' The hourglass is shown only on a cache miss. The outer Finally hides it
						' on every exit, including the early returns above.
						RENNONOR.ShowDALHourGlass?.Invoke()

						' A failed open is turned into an exception that carries the connection
						' error. The generic Catch below records it on the item.
						If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(con.ConnectionError)
						End If

						com = New SqlCommand With {
							.Connection = con.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = CacheItem.QueryTimeout,
							.CommandText = CacheItem.ProcName
						}
						com.Parameters.AddRange(CacheItem.SQLParameters.ToArray())
						oData.SelectCommand = com
						dt.BeginLoadData()
						oData.Fill(dt)
						dt.EndLoadData()
						' handle max rows
						If dt.Rows.Count > CacheItem.MaxRows Then
							' With MaxRows = 500 and 620 rows returned, the item is flagged
							' IsMaxRows and only the first 500 rows are kept. If MaxRows has no
							' value, the nullable comparison yields Nothing, which If treats as
							' False, so nothing is trimmed.
							CacheItem.IsMaxRows = True
							dt = dt.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable
						End If
						' cache results
						CacheItem.MasterData = dt
						' The item is cached only after Fill succeeds. A query that throws never
						' reaches this line, so failures are not cached.
						CacheItemList.Add(CacheItem)

						' t1 was captured before the connection opened, so the timing passed to
						' Finalise covers the open, the fill and the trimming.
						CacheItem.Finalise(CompositeUserName, t1, Nothing, Nothing, Nothing, False)

					Catch ex As SqlException
						CacheItem.Finalise(CompositeUserName, t1, Nothing, Nothing, ex, False)

					Catch ex As Exception
						CacheItem.Finalise(CompositeUserName, t1, Nothing, ex, Nothing, False)

					Finally
						' Cleanup runs on both the success and the failure paths, releasing the
						' connection and the adapter.
						If con IsNot Nothing Then con.CloseConn()
						con.Dispose()
						oData.Dispose()

					End Try

					' A failed fetch is returned as it stands, without ApplyLinq filtering or the
					' max-rows callback.
					If Not CacheItem.Success Then
						Return CacheItem
					End If

				End If

				' The max-rows handler fires for both cached and fresh truncated items. The item
				' is then filtered by ApplyLinq for the WebUID, and that result, not the cached
				' master item, is returned.
				If CacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)

				' extract the actual data views from master data
				Return CacheItem.ApplyLinq(WebUID)

			Finally
				' Runs on every exit from Get, including the row-security and user-lookup early
				' returns that never showed the hourglass.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function


		Public Function Save(
			TaxSelfEmploymentVehicleID As Integer?,
			TaxSelfEmploymentID As Integer?,
			VehicleName As String,
			CarServiceDate As Date?,
			BusinessMileageCount As Integer?,
			CommutingMileageCount As Integer?,
			PersonalMileageCount As Integer?,
			WebUID As Integer?,
			Optional ClientID As Integer? = Nothing
		) As ProcResult

			Dim params As List(Of SqlParameter) = New List(Of SqlParameter)
			Dim CompositeUserName As String = Nothing
			' An ID means update and its absence means insert. This choice drives the change-log
			' helper mode and the change type written after the save.
			Dim IsUpdate As Boolean = TaxSelfEmploymentVehicleID.HasValue
			' This is the global default. When a WebUID is supplied, it is replaced below by the
			' user's own HASCHANGELOG flag.
			Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

			RENNONOR.LastActivityDateTime = Date.Now
			Try

				' InputOutput so the procedure can hand back the record's ID. After execution it
				' is read from the @TaxSelfEmploymentVehicleID parameter.
				params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxSelfEmploymentVehicleID", SqlDbType.Int, ParameterDirection.InputOutput, TaxSelfEmploymentVehicleID))
				params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxSelfEmploymentID", SqlDbType.Int, ParameterDirection.Input, TaxSelfEmploymentID))
				params.Add(DAL.Helpers.ParameterHelper.CreateParameter("VehicleName", SqlDbType.VarChar, ParameterDirection.Input, VehicleName))
				params.Add(DAL.Helpers.ParameterHelper.CreateParameter("CarServiceDate", SqlDbType.Date, ParameterDirection.Input, CarServiceDate))
				params.Add(DAL.Helpers.ParameterHelper.CreateParameter("BusinessMileageCount", SqlDbType.Int, ParameterDirection.Input, BusinessMileageCount))
				params.Add(DAL.Helpers.ParameterHelper.CreateParameter("CommutingMileageCount", SqlDbType.Int, ParameterDirection.Input, CommutingMileageCount))
				params.Add(DAL.Helpers.ParameterHelper.CreateParameter("PersonalMileageCount", SqlDbType.Int, ParameterDirection.Input, PersonalMileageCount))
				params.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

				Dim ProcResult As ProcResult = New ProcResult With {
					.ProcName = "usp_SaveTaxSelfEmploymentVehicle",
					.RootName = "TaxSelfEmploymentVehicle",
					.Parameters = params,
					.ProcType = Constants.Enums.ProcType.SAVE
				}

				' Same row-security guard as Get. Without a WebUID, no permission check, change
				' log or database call happens.
				If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
					ProcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return ProcResult
				End If

				' client roles permission check:
				If WebUID IsNot Nothing Then
					' get the user's composite name and security level ID:
					Dim UserCacheItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)
					' Each security lookup that fails returns its extended error message.
					' CompositeUserName is still Nothing at this point.
					If Not UserCacheItem.Success Then
						ProcResult.Finalise(CompositeUserName, Nothing, UserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
						Return ProcResult
					End If
					CompositeUserName = UserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
					HasChangeLog = UserCacheItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

					' role check:
					UserCacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.[Get](561, UserCacheItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
					If Not UserCacheItem.Success Then
						ProcResult.Finalise(CompositeUserName, Nothing, UserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
						Return ProcResult
					End If
					If GeneralHelpers.IsEmpty(UserCacheItem.Data) Then
						ProcResult.Finalise(CompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
						Return ProcResult
					End If

					' row security check:
					UserCacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
					If Not UserCacheItem.Success Then
						ProcResult.Finalise(CompositeUserName, Nothing, UserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
						Return ProcResult
					End If
					If GeneralHelpers.IsEmpty(UserCacheItem.Data) Then
						ProcResult.Finalise(CompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
						Return ProcResult
					End If

				End If

				' The hourglass is shown only once every permission check has passed. The outer
				' Finally hides it either way.
				RENNONOR.ShowDALHourGlass?.Invoke()

				' changelog logic:
				Dim changeLogHelper As DAL.Helpers.ChangeLogHelper = New DAL.Helpers.ChangeLogHelper(IsUpdate, False, False)
				Dim item As CacheItem = Nothing
				Dim TaxReturnID As Integer? = Nothing
				Dim TaxReturnFullName As String = Nothing
				Dim prevTaxSelfEmploymentVehicleID As Integer? = Nothing
				Dim prevTaxSelfEmploymentID As Integer? = Nothing
				Dim prevVehicleName As String = Nothing
				Dim prevCarServiceDate As Date? = Nothing
				Dim prevBusinessMileageCount As Integer? = Nothing
				Dim prevCommutingMileageCount As Integer? = Nothing
				Dim prevPersonalMileageCount As Integer? = Nothing

				' Prior values are loaded only for updates, so on an insert every prev variable
				' stays Nothing and each Compare sees the field as newly set.
				If HasChangeLog Then
					If IsUpdate Then
						' If the current row cannot be read, the save is abandoned before the
						' procedure runs, so nothing is written.
						item = RENNONOR.DataLayer.TaxSelfEmploymentVehicle.Get(TaxSelfEmploymentVehicleID, WebUID)
						If Not item.Success Then
							ProcResult.Finalise(Nothing, Nothing, item.ExtendedErrorMessage, Nothing, Nothing, False)
							Return ProcResult
						End If
						If GeneralHelpers.IsNotEmpty(item.Data) Then
							prevTaxSelfEmploymentVehicleID = item.Data.Rows(0).Field(Of Integer?)(Fields.TAXSELFEMPLOYMENTVEHICLEID)
							prevTaxSelfEmploymentID = item.Data.Rows(0).Field(Of Integer?)(Fields.TAXSELFEMPLOYMENTID)
							prevVehicleName = item.Data.Rows(0).Field(Of String)(Fields.VEHICLENAME)
							prevCarServiceDate = item.Data.Rows(0).Field(Of Date?)(Fields.CARSERVICEDATE)
							prevBusinessMileageCount = item.Data.Rows(0).Field(Of Integer?)(Fields.BUSINESSMILEAGECOUNT)
							prevCommutingMileageCount = item.Data.Rows(0).Field(Of Integer?)(Fields.COMMUTINGMILEAGECOUNT)
							prevPersonalMileageCount = item.Data.Rows(0).Field(Of Integer?)(Fields.PERSONALMILEAGECOUNT)
						End If
					End If
					changeLogHelper.Compare("TaxSelfEmploymentVehicleID", TaxSelfEmploymentVehicleID, prevTaxSelfEmploymentVehicleID, Nothing, Nothing, False)
					' Both the new and the previous business IDs are resolved to full names
					' through TaxSelfEmployment lookups for readable change text. SafeRows(0)?.
					' yields Nothing when the lookup returns no row.
					changeLogHelper.Compare("Self Employment Business", TaxSelfEmploymentID, prevTaxSelfEmploymentID, If(TaxSelfEmploymentID.HasValue, RENNONOR.DataLayer.TaxSelfEmployment.Get(TaxSelfEmploymentID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxSelfEmployment.Fields.TAXSELFEMPLOYMENTFULLNAME), Nothing), If(prevTaxSelfEmploymentID.HasValue, RENNONOR.DataLayer.TaxSelfEmployment.Get(prevTaxSelfEmploymentID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxSelfEmployment.Fields.TAXSELFEMPLOYMENTFULLNAME), Nothing), False)
					changeLogHelper.Compare("Vehicle Name / Registration", VehicleName, prevVehicleName, Nothing, Nothing, False)
					' Only the date comparison passes True as the last argument; every other
					' Compare passes False.
					changeLogHelper.Compare("Car Service Date", CarServiceDate, prevCarServiceDate, Nothing, Nothing, True)
					changeLogHelper.Compare("Business Miles", BusinessMileageCount, prevBusinessMileageCount, Nothing, Nothing, False)
					changeLogHelper.Compare("Commuting Miles", CommutingMileageCount, prevCommutingMileageCount, Nothing, Nothing, False)
					changeLogHelper.Compare("Personal Miles", PersonalMileageCount, prevPersonalMileageCount, Nothing, Nothing, False)
				End If


				Dim con As Connection = New Connection
				Dim com As SqlCommand
				Dim t1 As Long = Date.Now.Ticks
				Try
					If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(con.ConnectionError)
					End If
					com = New SqlCommand With {
						.Connection = con.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxSelfEmploymentVehicle),
						.CommandText = ProcResult.ProcName
					}
					com.Parameters.AddRange(params.ToArray())
					com.ExecuteNonQuery()

					' A DBNull output ID is turned into an exception, so the generic Catch marks
					' the result failed even though the procedure ran.
					If com.Parameters("@TaxSelfEmploymentVehicleID").Value Is DBNull.Value Then
						Throw New Exception("No value was returned for TaxSelfEmploymentVehicleID")
					End If

					' On insert this is the new record's ID; on update it is the existing one. The
					' change-log block below uses it to re-read the row.
					ProcResult.ReturnValue = CType(com.Parameters("@TaxSelfEmploymentVehicleID").Value, Integer?)

					' Outside the web context, the save is also recorded through DBWebCacheExpiry
					' for this procedure.
					If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxSelfEmploymentVehicle)
					ProcResult.Finalise(CompositeUserName, t1, Nothing, Nothing, Nothing, False)

				Catch ex As SqlException
					ProcResult.Finalise(CompositeUserName, t1, Nothing, Nothing, ex, False)

				Catch ex As Exception
					ProcResult.Finalise(CompositeUserName, t1, Nothing, ex, Nothing, False)

				Finally
					' Related cache is expired whether or not the save succeeded. The change log
					' is written only on success and only when Compare found differences.
					CacheExpiry.ExpireSaveRelatedCache()
					If HasChangeLog AndAlso ProcResult.Success AndAlso changeLogHelper.HasChanges Then
						' this is the saved item after changes:
						item = RENNONOR.DataLayer.TaxSelfEmploymentVehicle.Get(ProcResult.ReturnValue, WebUID)
						' The saved row is re-read to find its tax return, and the tax return's
						' full name is looked up only when an ID comes back. SafeRows(0)?. leaves
						' both Nothing if the row is missing.
						TaxReturnID = item.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)
						If TaxReturnID IsNot Nothing Then
							TaxReturnFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(TaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
						End If
						' The second argument is 2 for an update and 1 for an insert, following
						' IsUpdate.
						RENNONOR.DataLayer.ChangeLog.Save(
							Nothing,
							If(IsUpdate, 2, 1),
							changeLogHelper.ChangeText,
							ProcResult.ReturnValue,
							item.Data.SafeRows(0)?.Field(Of String)(Fields.SELFEMPLOYMENTVEHICLEFULLNAME),
							TaxReturnID,
							TaxReturnFullName,
							Constants.Enums.DBChangeLogKey.TaxSelfEmploymentVehicle,
							WebUID,
							Nothing,
							Nothing
						)
					End If
					If con IsNot Nothing Then con.CloseConn()
					con.Dispose()
				End Try


				Return ProcResult

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function


		Public Function Delete(
			TaxSelfEmploymentVehicleID As Integer?,
			Optional WebUID As Integer? = Nothing,
			Optional ClientID As Integer? = Nothing
		) As ProcResult

			Dim params As New List(Of SqlParameter)
			Dim CompositeUserName As String = Nothing
			Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

			RENNONOR.LastActivityDateTime = Date.Now
			Try

				' Unlike Save, the ID is input-only, because the delete procedure hands nothing
				' back.
				params.Add(Helpers.ParameterHelper.CreateParameter("TaxSelfEmploymentVehicleID", SqlDbType.Int, ParameterDirection.Input, TaxSelfEmploymentVehicleID))
				params.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

				Dim ProcResult As New ProcResult With {
					.ProcName = "usp_DeleteTaxSelfEmploymentVehicle",
					.RootName = "TaxSelfEmploymentVehicle",
					.Parameters = params,
					.ProcType = Constants.Enums.ProcType.DELETE
				}

				' Same row-security guard as Save. Without a WebUID, no permission check or delete
				' happens.
				If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
					ProcResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return ProcResult
				End If

				' client roles permission check:
				If WebUID IsNot Nothing Then
					' get the user's composite name and security level ID:
					Dim UserCacheItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)
					If Not UserCacheItem.Success Then
						ProcResult.Finalise(CompositeUserName, Nothing, UserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
						Return ProcResult
					End If
					CompositeUserName = UserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
					HasChangeLog = UserCacheItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

					' role check:
					UserCacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.[Get](561, UserCacheItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
					If Not UserCacheItem.Success Then
						ProcResult.Finalise(CompositeUserName, Nothing, UserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
						Return ProcResult
					End If
					If GeneralHelpers.IsEmpty(UserCacheItem.Data) Then
						ProcResult.Finalise(CompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
						Return ProcResult
					End If

					' row security check:
					UserCacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
					If Not UserCacheItem.Success Then
						ProcResult.Finalise(CompositeUserName, Nothing, UserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
						Return ProcResult
					End If
					If GeneralHelpers.IsEmpty(UserCacheItem.Data) Then
						ProcResult.Finalise(CompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
						Return ProcResult
					End If

				End If

				RENNONOR.ShowDALHourGlass?.Invoke()

				' changelog logic:
				Dim changeLogHelper As DAL.Helpers.ChangeLogHelper = New DAL.Helpers.ChangeLogHelper(False, True, False)
				Dim item As CacheItem = Nothing
				Dim prevTaxSelfEmploymentVehicleID As Integer? = Nothing
				Dim prevTaxReturnID As Integer? = Nothing
				Dim prevTaxReturnFullName As String = Nothing
				If HasChangeLog Then
					' The row is read before deleting because it cannot be read afterwards. If
					' that read fails, the delete is abandoned.
					item = RENNONOR.DataLayer.TaxSelfEmploymentVehicle.Get(TaxSelfEmploymentVehicleID, WebUID)
					If Not item.Success Then
						ProcResult.Finalise(Nothing, Nothing, item.ExtendedErrorMessage, Nothing, Nothing, False)
						Return ProcResult
					End If
					' The tax return ID is taken through SafeRows, so an empty result leaves it
					' Nothing and skips the name lookup.
					prevTaxReturnID = item.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)
					If prevTaxReturnID IsNot Nothing Then
						prevTaxReturnFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(prevTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
					End If
					If GeneralHelpers.IsNotEmpty(item.Data) Then
						prevTaxSelfEmploymentVehicleID = item.Data.Rows(0).Field(Of Integer?)(Fields.TAXSELFEMPLOYMENTVEHICLEID)
						Dim prevTaxSelfEmploymentID As Integer? = item.Data.Rows(0).Field(Of Integer?)(Fields.TAXSELFEMPLOYMENTID)
						Dim prevVehicleName As String = item.Data.Rows(0).Field(Of String)(Fields.VEHICLENAME)
						Dim prevCarServiceDate As Date? = item.Data.Rows(0).Field(Of Date?)(Fields.CARSERVICEDATE)
						Dim prevBusinessMileageCount As Integer? = item.Data.Rows(0).Field(Of Integer?)(Fields.BUSINESSMILEAGECOUNT)
						Dim prevCommutingMileageCount As Integer? = item.Data.Rows(0).Field(Of Integer?)(Fields.COMMUTINGMILEAGECOUNT)
						Dim prevPersonalMileageCount As Integer? = item.Data.Rows(0).Field(Of Integer?)(Fields.PERSONALMILEAGECOUNT)
						' Each Compare passes Nothing as the new value against the stored one, so
						' the change text lists every field's value before removal.
						changeLogHelper.Compare("TaxSelfEmploymentVehicleID", Nothing, prevTaxSelfEmploymentVehicleID, Nothing, Nothing, False)
						changeLogHelper.Compare("Self Employment Business", Nothing, prevTaxSelfEmploymentID, Nothing, If(prevTaxSelfEmploymentID.HasValue, RENNONOR.DataLayer.TaxSelfEmployment.Get(prevTaxSelfEmploymentID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxSelfEmployment.Fields.TAXSELFEMPLOYMENTFULLNAME), Nothing), False)
						changeLogHelper.Compare("Vehicle Name / Registration", Nothing, prevVehicleName, Nothing, Nothing, False)
						changeLogHelper.Compare("Car Service Date", Nothing, prevCarServiceDate, Nothing, Nothing, True)
						changeLogHelper.Compare("Business Miles", Nothing, prevBusinessMileageCount, Nothing, Nothing, False)
						changeLogHelper.Compare("Commuting Miles", Nothing, prevCommutingMileageCount, Nothing, Nothing, False)
						changeLogHelper.Compare("Personal Miles", Nothing, prevPersonalMileageCount, Nothing, Nothing, False)
					End If
				End If

				Dim con As Connection = New Connection
				Dim com As SqlCommand
				Dim t1 As Long = Date.Now.Ticks
				Try

					If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(con.ConnectionError)
					End If

					com = New SqlCommand With {
						.Connection = con.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxSelfEmploymentVehicle),
						.CommandText = ProcResult.ProcName
					}
					com.Parameters.AddRange(params.ToArray())
					com.ExecuteNonQuery()

					' Outside the web context, the delete is recorded through DBWebCacheExpiry,
					' matching the save path.
					If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxSelfEmploymentVehicle)

					' Here the change log is written inside the Try, right after the procedure
					' returns, and only if the pre-delete read found a row. Save instead writes
					' its log in the Finally.
					If HasChangeLog AndAlso GeneralHelpers.IsNotEmpty(item.Data) Then
						RENNONOR.DataLayer.ChangeLog.Save(
							Nothing,
							Constants.Enums.ChangeLogType.D,
							changeLogHelper.ChangeText,
							prevTaxSelfEmploymentVehicleID,
							item.Data.Rows(0).Field(Of String)(Fields.SELFEMPLOYMENTVEHICLEFULLNAME),
							prevTaxReturnID,
							prevTaxReturnFullName,
							Constants.Enums.DBChangeLogKey.TaxSelfEmploymentVehicle,
							WebUID,
							Nothing,
							Nothing
						)
					End If

					ProcResult.Finalise(CompositeUserName, t1, Nothing, Nothing, Nothing, False)

				Catch ex As SqlException
					ProcResult.Finalise(CompositeUserName, t1, Nothing, Nothing, ex, False)

				Catch ex As Exception
					ProcResult.Finalise(CompositeUserName, t1, Nothing, ex, Nothing, False)

				Finally
					' Related cache is expired on both success and failure, before the connection
					' is closed.
					CacheExpiry.ExpireDeleteRelatedCache()
					If con IsNot Nothing Then con.CloseConn()
					con.Dispose()
				End Try

				Return ProcResult

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class
End Namespace
