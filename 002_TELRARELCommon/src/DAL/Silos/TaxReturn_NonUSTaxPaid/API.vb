' Reads and saves non-US tax paid data for a tax return through stored procedures. Get keeps
' fetched results in an in-memory list shared by calls on the same instance. On each call it drops
' expired entries, reuses the newest matching entry or runs usp_GetTaxReturn_NonUSTaxPaid, then
' returns what ApplyLinq builds for the WebUID. Save checks the user, role and row security, then
' records before and after values for the change log. It then runs usp_SaveTaxReturn_NonUSTaxPaid,
' expires related cache and writes the change log. Both methods set LastActivityDateTime and hide
' the hourglass in an outer Finally.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Linq
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.DAL.Constants.Enums
Imports Microsoft.Data.SqlClient
Imports System.ComponentModel

Namespace DAL.Silos.TaxReturn_NonUSTaxPaid

	Public Class API
		''' <summary>
		''' The same server, database and login are used for every connection Get and Save open.
		''' </summary>
		Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

		''' <summary>
		''' Holds successful fetches until they expire. BlockingCollection lets calls take and
		''' re-add entries concurrently.
		''' </summary>
		Friend Property CacheItemList() As BlockingCollection(Of CacheItem)
		Friend Property CacheName() As String

		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one entry carries this id; none or duplicates give False.
				Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
			Me.CacheItemList = New BlockingCollection(Of CacheItem)
			Me.CacheName = "TaxReturn_NonUSTaxPaid"
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](Optional TaxReturnID As Nullable(Of Integer) = Nothing,
				Optional WebUID As Nullable(Of Integer) = Nothing) As CacheItem
			Dim item = New CacheItem(TaxReturnID)
			item.ProcName = "usp_GetTaxReturn_NonUSTaxPaid"
			item.RootName = "TaxReturn_NonUSTaxPaid"
			item.RootDisplayName = "TDO"

			Dim userName As String = Nothing
			RENNONOR.LastActivityDateTime = DateTime.Now

			Try

				' With row security on and no WebUID, the item is finalised and returned without
				' any query.
				If RENNONOR.IsRowSecurity AndAlso WebUID.HasValue = False Then
					item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return item
				End If

				If WebUID.HasValue Then
					' Looks up the user name passed to Finalise; if the lookup fails, the item
					' goes back carrying that lookup's error message.
					Dim dbUserResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If dbUserResult.Success = False Then
						item.Finalise(userName, Nothing, dbUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
						Return item
					End If
					userName = dbUserResult.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
				End If

				' Expiry sweep: each of the Count entries present at the start is taken once and
				' re-added only if not yet expired. With three entries and one expired, two
				' remain.
				For n = 1 To Me.CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(taken)
				Next

				' Searches newest expiry first; the first entry whose TaxReturnID matches by
				' ExactMatch replaces the new item.
				For Each cachedItem In Me.CacheItemList.OrderByDescending(Function(c) c.ExpiryDateTime)
					If cachedItem.IsMaxRows Then
						If Not GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then Continue For
						item = cachedItem
						Exit For
					End If

					If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
						item = cachedItem
						Exit For
					End If
				Next

				' MasterData is still Nothing only when no cached entry matched, because only
				' items with a filled table are ever cached.
				If item.MasterData Is Nothing Then

					' The id comes from the current ticks, and the timeout, expiry and row limit
					' are read for this query type.
					item.CacheItemID = Now.Ticks
					item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(QueryTimeoutTypeEnum.GetTaxReturn_NonUSTaxPaid)
					item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(QueryTimeoutTypeEnum.GetTaxReturn_NonUSTaxPaid)
					item.MaxRows = RENNONOR.DataLayer.GetMaxRows(QueryTimeoutTypeEnum.GetTaxReturn_NonUSTaxPaid)

					Dim da = New SqlDataAdapter
					Dim dt = New DataTable
					Dim connection = New Framework.Connection
					Dim cmd As SqlCommand

					Dim cliStartDT = Now.Ticks
					item.Parameters = item.SQLParameters

					Try
						RENNONOR.ShowDALHourGlass?.Invoke()
						If connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(connection.ConnectionError)
						cmd = New SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
						cmd.Parameters.AddRange(item.SQLParameters.ToArray)
						da.SelectCommand = cmd
						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()

						' Limits the table to MaxRows and flags the item. With MaxRows 1000 and
						' 1500 rows returned, 1000 are kept and IsMaxRows is set, which also marks
						' the cached copy.
						If dt.Rows.Count > item.MaxRows Then
							item.IsMaxRows = True
							dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable
						End If

						item.MasterData = dt
						' The entry is cached only after a successful fill, so failed queries are
						' retried on the next call.
						Me.CacheItemList.Add(item)
						item.Finalise(userName, cliStartDT, Nothing, Nothing, Nothing, False)

					Catch ex As Microsoft.Data.SqlClient.SqlException
						' SqlException goes to its own Finalise argument, kept apart from other
						' exceptions.
						item.Finalise(userName, cliStartDT, Nothing, Nothing, ex, False)
					Catch ex As Exception
						item.Finalise(userName, cliStartDT, Nothing, ex, Nothing, False)
					Finally
						' Closes the connection and disposes the adapter whether or not the fill
						' worked.
						If connection IsNot Nothing Then connection.CloseConn()
						connection.Dispose()
						da.Dispose()
					End Try

					' A failed fetch is returned as it is, without ApplyLinq or the max-rows
					' handler.
					If item.Success = False Then Return item

				End If

				' The optional handler is told when a cached or fresh result was cut to MaxRows.
				If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)
				Return item.ApplyLinq(WebUID)

			Finally
				' Runs on every exit, including the early returns made before the hourglass was
				' shown.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

		''' <summary>
		''' A TaxReturnID means an update; without one it is an insert, and the new ID comes back
		''' from the procedure into ReturnValue.
		''' </summary>
		Public Function Save(TaxReturnID As Nullable(Of Integer), NonUSTaxYNAnswerID As Nullable(Of Integer), NonUSTaxReturnYNAnswerID As Nullable(Of Integer),
				NonUSTaxReturnFileYNAnswerID As Nullable(Of Integer), WebUID As Nullable(Of Integer), Optional ClientID As Nullable(Of Integer) = Nothing) As ProcResult
			Dim parameters = New List(Of Microsoft.Data.SqlClient.SqlParameter)
			Dim userName As String = Nothing
			Dim isUpdate As Boolean = TaxReturnID.HasValue
			' Starts from the global change-log setting; a known web user's own setting replaces
			' it below.
			Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
			RENNONOR.LastActivityDateTime = DateTime.Now

			Try

				' InputOutput, so the procedure can hand back the saved TaxReturnID, which is read
				' after ExecuteNonQuery.
				parameters.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
				parameters.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("NonUSTaxYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSTaxYNAnswerID))
				parameters.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("NonUSTaxReturnYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSTaxReturnYNAnswerID))
				parameters.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("NonUSTaxReturnFileYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSTaxReturnFileYNAnswerID))
				parameters.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

				Dim returnItem = New ProcResult With {
					.ProcName = "usp_SaveTaxReturn_NonUSTaxPaid",
					.RootName = "TaxReturn_NonUSTaxPaid",
					.Parameters = parameters,
					.ProcType = Constants.Enums.ProcType.SAVE}

				' Same row-security short-circuit as Get: no WebUID means nothing is saved.
				If RENNONOR.IsRowSecurity AndAlso WebUID.HasValue = False Then
					returnItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return returnItem
				End If

				If WebUID.HasValue Then
					Dim dbUserResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If dbUserResult.Success = False Then
						returnItem.Finalise(userName, Nothing, dbUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
						Return returnItem
					End If
					userName = dbUserResult.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
					hasChangeLog = dbUserResult.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

					' An empty result from the full-access role check means the user's role may
					' not edit, and the save is refused.
					dbUserResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbUserResult.Data.Rows(0).Field(Of Integer)(DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))
					If dbUserResult.Success = False Then
						returnItem.Finalise(userName, Nothing, dbUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
						Return returnItem
					End If
					If GeneralHelpers.IsEmpty(dbUserResult.Data) Then
						returnItem.Finalise(userName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
						Return returnItem
					End If

					' Row security is checked for the given ClientID with the edit flag set; an
					' empty result refuses the save.
					dbUserResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
					If dbUserResult.Success = False Then
						returnItem.Finalise(userName, Nothing, dbUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
						Return returnItem
					End If
					If GeneralHelpers.IsEmpty(dbUserResult.Data) Then
						returnItem.Finalise(userName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
						Return returnItem
					End If
				End If

				RENNONOR.ShowDALHourGlass?.Invoke()

				' Collects the differences between new and existing values for the change log
				' text.
				Dim compare = New Helpers.ChangeLogHelper(isUpdate, False, False)
				Dim existingResult As CacheItem = Nothing
				Dim existing_TaxYEARID As Nullable(Of Integer) = Nothing
				Dim existing_WINSCREENID As String = Nothing
				Dim existing_TAXRETURNID As Nullable(Of Integer) = Nothing
				Dim existing_NONUSSELFEMPLOYMENTYNANSWERID As Nullable(Of Integer) = Nothing
				Dim existing_NONUSTAXRETURNYNANSWERID As Nullable(Of Integer) = Nothing
				Dim existing_NONUSTAXRETURNFILEYNANSWERID As Nullable(Of Integer) = Nothing

				If hasChangeLog Then

					If isUpdate Then

						' On update, the current record is read through Get, cache included, to
						' get the old answer IDs. On insert they stay Nothing.
						existingResult = RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.Get(TaxReturnID, WebUID)
						If existingResult.Success = False Then
							returnItem.Finalise(Nothing, Nothing, existingResult.ExtendedErrorMessage, Nothing, Nothing, False)
							Return returnItem
						End If

						If GeneralHelpers.IsNotEmpty(existingResult.Data) Then
							existing_TAXRETURNID = existingResult.Data.Rows(0).Field(Of Nullable(Of Integer))(TaxReturn_NonUSTaxPaid.Fields.TAXRETURNID)
							existing_NONUSSELFEMPLOYMENTYNANSWERID = existingResult.Data.Rows(0).Field(Of Nullable(Of Integer))(TaxReturn_NonUSTaxPaid.Fields.NONUSTAXYNANSWERID)
							existing_NONUSTAXRETURNYNANSWERID = existingResult.Data.Rows(0).Field(Of Nullable(Of Integer))(TaxReturn_NonUSTaxPaid.Fields.NONUSTAXRETURNYNANSWERID)
							existing_NONUSTAXRETURNFILEYNANSWERID = existingResult.Data.Rows(0).Field(Of Nullable(Of Integer))(TaxReturn_NonUSTaxPaid.Fields.NONUSTAXRETURNFILEYNANSWERID)
						End If

					End If

					' Each Compare gets a label, the new and old IDs, and their YNAnswer display
					' names. A name is looked up only when its ID is not Nothing.
					compare.Compare(Of Nullable(Of Integer))("TaxReturnID", TaxReturnID, existing_TAXRETURNID, Nothing, Nothing, False)

					compare.Compare(Of Nullable(Of Integer))("Non-US Tax Paid?", NonUSTaxYNAnswerID, existing_NONUSSELFEMPLOYMENTYNANSWERID,
							If(NonUSTaxYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, NonUSTaxYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME)),
							If(existing_NONUSSELFEMPLOYMENTYNANSWERID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, existing_NONUSSELFEMPLOYMENTYNANSWERID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME)), False)

					compare.Compare(Of Nullable(Of Integer))("Submitted Non-US Tax Return?", NonUSTaxReturnYNAnswerID, existing_NONUSTAXRETURNYNANSWERID,
							If(NonUSTaxReturnYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, NonUSTaxReturnYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME)),
							If(existing_NONUSTAXRETURNYNANSWERID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, existing_NONUSTAXRETURNYNANSWERID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME)), False)

					compare.Compare(Of Nullable(Of Integer))("Non-US Tax Return Uploaded?", NonUSTaxReturnFileYNAnswerID, existing_NONUSTAXRETURNFILEYNANSWERID,
							If(NonUSTaxReturnFileYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, NonUSTaxReturnFileYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME)),
							If(existing_NONUSTAXRETURNFILEYNANSWERID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, existing_NONUSTAXRETURNFILEYNANSWERID, False, WebUID).Data, 0)?.Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME)), False)

				End If

				Dim conn = New Framework.Connection
				Dim cliStartDT = Now.Ticks

				Try
					' The connection here is separate from the one Get uses, and the save timeout
					' comes from its own query type.
					If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)
					Dim cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(QueryTimeoutTypeEnum.SaveTaxReturn_NonUSTaxPaid), .CommandText = returnItem.ProcName}
					cmd.Parameters.AddRange(parameters.ToArray)
					cmd.ExecuteNonQuery()

					' A DBNull output means the procedure produced no TaxReturnID; it is treated
					' as a failure and goes to the general exception branch.
					If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
					returnItem.ReturnValue = cmd.Parameters("@TaxReturnID").Value

					' Outside the web host, a cache-expiry record is saved for this query type.
					If RENNONOR.IsWeb = False Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(QueryTimeoutTypeEnum.SaveTaxReturn_NonUSTaxPaid)
					returnItem.Finalise(userName, cliStartDT, Nothing, Nothing, Nothing, False)

				Catch ex As Microsoft.Data.SqlClient.SqlException
					returnItem.Finalise(userName, cliStartDT, Nothing, Nothing, ex, False)
				Catch ex As Exception
					returnItem.Finalise(userName, cliStartDT, Nothing, ex, Nothing, False)
				Finally
					' Related cache is expired whether or not the save succeeded.
					CacheExpiry.ExpireSaveRelatedCache()

					' The change log is written only when it is enabled, the save succeeded and
					' some value changed. The saved record is read again to get TAXRETURNFULLNAME
					' for the log.
					If hasChangeLog AndAlso returnItem.Success AndAlso compare.HasChanges Then

						Dim savedResult = RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.Get(returnItem.ReturnValue, WebUID)

						RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isUpdate, DAL.Constants.Enums.ProcType.UPDATE, DAL.Constants.Enums.ProcType.INSERT), compare.ChangeText, returnItem.ReturnValue,
								GeneralHelpers.SafeRows(savedResult.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
								existing_TaxYEARID, existing_WINSCREENID, DAL.Constants.Enums.RootForeignKeyEnum.TAXRETURNID, WebUID, Nothing, Nothing)
					End If

					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
				End Try

				Return returnItem

			Finally
				' Hides the hourglass on every exit, including the security rejections made before
				' it was shown.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class

End Namespace
