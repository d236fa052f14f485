' Reads and saves one tax return's US dividend answers through stored procedures, keeping read
' results in an in-memory cache whose entries expire. Get drops expired entries, reuses a cached
' result whose TaxReturnID matches, and otherwise runs the read procedure, trims the rows to the
' configured limit and caches the result. Save checks user, role and row permissions when a WebUID
' is given, describes the changes against the stored values, runs the save procedure and reads
' back the record key. Save calls Get to load the values before and after the write, and both
' methods wrap their work in the optional hourglass callbacks.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_USDividend

	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Shared cache of read results; the blocking collection lets Get take items out and put
		''' them back during purging.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "TaxReturn_USDividend"

		''' <summary>
		''' True only when exactly one cached entry carries this ID, so zero or duplicate matches
		''' both give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem

			' Starts as an uncached result; a cache hit below replaces it, and an empty MasterData
			' later marks a miss.
			Dim item As New CacheItem(TaxReturnID)
			item.ProcName = "usp_GetTaxReturn_USDividend"
			item.RootName = "TaxReturn_USDividend"
			item.RootDisplayName = "TDO"
			Dim uname As String = Nothing

			RENNONOR.LastActivityDateTime = Date.Now
			Try
				' With row security on, a read without a web user is finalised as refused and
				' never reaches the database.
				If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
					item.Finalise(rowSecurity:=True)
					Return item
				End If

				If WebUID.HasValue Then
					Dim webItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not webItem.Success Then
						item.Finalise(uname, errorMessage:=webItem.ExtendedErrorMessage)
						Return item
					Else
						' The user name from the first security row is passed to every Finalise
						' call so results record who ran them.
						uname = webItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
					End If
				End If

				' Loops over the count taken at the start, taking each entry once and re-adding it
				' only if it is unexpired; with three entries and one expired, two remain.
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				' Searches the entry with the latest expiry first, so the most recently cached
				' match wins.
				For Each cacheItem In (From blItem In CacheItemList Order By blItem.ExpiryDateTime Descending)
					' Truncated and full entries are matched by the same rule, an exact
					' TaxReturnID match, and other entries are skipped.
					If cacheItem.IsMaxRows Then
						If GeneralHelpers.ExactMatch(cacheItem.TaxReturnID, TaxReturnID) Then
							item = cacheItem
							Exit For
						Else
							Continue For
						End If
					End If
					If GeneralHelpers.ExactMatch(cacheItem.TaxReturnID, TaxReturnID) Then
						item = cacheItem
						Exit For
					End If
				Next

				If item.MasterData Is Nothing Then

					' The tick count becomes the entry's ID, the key that CacheExists looks up.
					item.CacheItemID = Date.Now.Ticks
					item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_USDividend)
					item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_USDividend)
					item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_USDividend)

					Dim conn As New Framework.Connection
					Dim cmd As SqlCommand
					Dim da As New SqlDataAdapter
					Dim dt As New DataTable
					Dim t As Long = Date.Now.Ticks

					'ADD PARAMETERS TO SQL OBJECT
					item.Parameters = item.SQLParameters

					'CONNECT TO DB AND RUN PROC
					Try

						RENNONOR.ShowDALHourGlass?.Invoke()

						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New System.Exception(conn.ConnectionError)
						End If

						cmd = New SqlCommand With {
							.Connection = conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = item.QueryTimeout,
							.CommandText = item.ProcName
						}
						' The parameters come from the item, so they follow the TaxReturnID the
						' item was built with.
						cmd.Parameters.AddRange(item.SQLParameters.ToArray)
						da.SelectCommand = cmd
						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()

						Dim rowCount As Integer = dt.Rows.Count

						' If MaxRows is Nothing, the nullable comparison is not True and no rows
						' are cut; with MaxRows 500 and 620 rows returned, the first 500 are kept
						' and IsMaxRows is set.
						If rowCount > item.MaxRows Then
							item.IsMaxRows = True
							dt = dt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
						End If

						item.MasterData = dt

						' The entry is cached only after a successful fill, so a failed query
						' leaves nothing behind to be reused.
						CacheItemList.Add(item)

						item.Finalise(uname, t)

					Catch ex1 As SqlException
						item.Finalise(uname, t, Nothing, Nothing, ex1)
					Catch ex3 As System.Exception
						item.Finalise(uname, t, Nothing, ex3)
					Finally
						If conn IsNot Nothing Then
							conn.CloseConn()
						End If
						conn.Dispose()
						da.Dispose()
					End Try

					' A failed load is returned as it is, skipping the max-rows callback and the
					' ApplyLinq step.
					If Not item.Success Then
						Return item
					End If

				End If

				If item.IsMaxRows Then
					' Runs for cache hits too, so a cached truncated result triggers the callback
					' again.
					RENNONOR.HandleDALIsMaxRows?.Invoke(item)
				End If

				Return item.ApplyLinq(WebUID)

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

		Public Function Save _
		(
			ByVal TaxReturnID As Integer?,
			ByVal USDividendYNAnswerID As Integer?,
			ByVal WebUID As Integer?,
			ByVal USDividendForm1099AnswerTypeID As Integer?,
			Optional ByVal ClientID As Integer? = Nothing
		) _
		As ProcResult

			Dim item As ProcResult
			Dim Params As New List(Of SqlParameter)
			Dim uname As String = Nothing
			' A supplied TaxReturnID means the record is updated; without one, the procedure
			' inserts and returns the new ID.
			Dim isEdit As Boolean = TaxReturnID.HasValue
			Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

			RENNONOR.LastActivityDateTime = Date.Now

			Try
				' Sent as InputOutput so the procedure can return the key, which is read after
				' execution.
				Params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
				Params.Add(ParameterHelper.CreateParameter("USDividendYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USDividendYNAnswerID))
				Params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
				Params.Add(ParameterHelper.CreateParameter("USDividendForm1099AnswerTypeID", SqlDbType.Int, ParameterDirection.Input, USDividendForm1099AnswerTypeID))

				'SET UP PROCRESULT OBJECT
				item = New ProcResult With {
					.ProcName = "usp_SaveTaxReturn_USDividend",
					.RootName = "TaxReturn_USDividend",
					.Parameters = Params,
					.ProcType = DAL.Constants.Enums.ProcType.SAVE
				}

				' A save under row security without a web user is refused before any permission
				' lookup.
				If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
					item.Finalise(rowSecurity:=True)
					Return item
				End If

				If WebUID.HasValue Then

					Dim webItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not webItem.Success Then
						item.Finalise(uname, errorMessage:=webItem.ExtendedErrorMessage)
						Return item
					Else
						uname = webItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
						' The user's own setting replaces the global change-log flag for this
						' save.
						hasChangeLog = webItem.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
						' Full access is checked for the user's role; an empty result refuses the
						' save.
						webItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, webItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
						If Not webItem.Success Then
							item.Finalise(uname, errorMessage:=webItem.ExtendedErrorMessage)
							Return item
						ElseIf GeneralHelpers.IsEmpty(webItem.Data) Then
							item.Finalise(uname, errorMessage:="The current user does not have role security permission to edit this data")
							Return item
						End If
						' Row security is then checked for the given ClientID; an empty result
						' also refuses the save.
						webItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
						If Not webItem.Success Then
							item.Finalise(uname, errorMessage:=webItem.ExtendedErrorMessage)
							Return item
						ElseIf GeneralHelpers.IsEmpty(webItem.Data) Then
							item.Finalise(uname, errorMessage:="The current user does not have row security permission to edit this data")
							Return item
						End If
					End If

				End If

				RENNONOR.ShowDALHourGlass?.Invoke()

				Dim changeLogHelper = New ChangeLogHelper(isEdit)

				Dim cacheItem As CacheItem = Nothing
				Dim ParentFKValue_Existing As Integer? = Nothing
				Dim TaxReturnFullName_Existing As String = Nothing
				Dim TaxReturnID_Existing As Integer? = Nothing
				Dim USDividendYNAnswerID_Existing As Integer? = Nothing
				Dim USDividendForm1099AnswerTypeID_Existing As Integer? = Nothing

				' Old values are loaded only when logging is on and an existing record is being
				' edited; for inserts they stay Nothing, so every supplied value counts as a
				' change.
				If hasChangeLog Then

					If isEdit Then
						' Reads through Get with the same WebUID, so the stored values pass the
						' same security checks and may come from the cache.
						cacheItem = RENNONOR.DataLayer.TaxReturn_USDividend.Get(TaxReturnID, WebUID)
						If Not cacheItem.Success Then
							item.Finalise(errorMessage:=cacheItem.ExtendedErrorMessage)
							Return item
						End If
						If GeneralHelpers.IsNotEmpty(cacheItem.Data) Then
							TaxReturnID_Existing = cacheItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
							USDividendYNAnswerID_Existing = cacheItem.Data.Rows(0).Field(Of Integer?)(Fields.USDIVIDENDYNANSWERID)
							USDividendForm1099AnswerTypeID_Existing = cacheItem.Data.Rows(0).Field(Of Integer?)(Fields.USDIVIDENDFORM1099ANSWERTYPEID)
						End If

					End If

					changeLogHelper.Compare(Of Integer?)(
						"TaxReturnID",
						TaxReturnID,
						TaxReturnID_Existing
					)
					' Besides the IDs, the lookup names for the new and old answers are passed so
					' the change text can show readable values; a missing lookup row gives
					' Nothing.
					changeLogHelper.Compare(Of Integer?)(
						"US Dividend Income?",
						USDividendYNAnswerID,
						USDividendYNAnswerID_Existing,
						If(USDividendYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(Nothing, USDividendYNAnswerID, , WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
						If(USDividendYNAnswerID_Existing.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(Nothing, USDividendYNAnswerID_Existing, , WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing)
					)
					changeLogHelper.Compare(Of Integer?)(
						"Form 1099-DIV for any dividend?",
						USDividendForm1099AnswerTypeID,
						USDividendForm1099AnswerTypeID_Existing,
						If(USDividendForm1099AnswerTypeID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Form1099AnswerType.Get(USDividendForm1099AnswerTypeID, WebUID).Data, 0)?.Field(Of String)(Form1099AnswerType.Fields.FORM1099ANSWERNAME), Nothing),
						If(USDividendForm1099AnswerTypeID_Existing.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Form1099AnswerType.Get(USDividendForm1099AnswerTypeID_Existing, WebUID).Data, 0)?.Field(Of String)(Form1099AnswerType.Fields.FORM1099ANSWERNAME), Nothing)
					)

				End If

				Dim conn As New Framework.Connection
				Dim cmd As SqlCommand
				Dim t As Long = Date.Now.Ticks

				Try

					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New System.Exception(conn.ConnectionError)
					End If

					cmd = New SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_USDividend),
						.CommandText = item.ProcName
					}
					cmd.Parameters.AddRange(Params.ToArray)
					cmd.ExecuteNonQuery()

					' A null output key means the procedure saved nothing that can be identified,
					' so it is treated as a failure.
					If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
						Throw New System.Exception("No value was returned for TaxReturnID")
					Else
						item.ReturnValue = cmd.Parameters("@TaxReturnID").Value
					End If

					' Only callers outside the web record a cache expiry for this procedure.
					If Not RENNONOR.IsWeb Then
						RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_USDividend)
					End If

					item.Finalise(uname, t)

				Catch ex1 As SqlException
					item.Finalise(uname, t, , , ex1)
				Catch ex3 As System.Exception
					item.Finalise(uname, t, , ex3)
				Finally

					' Runs in Finally, so related caches are expired even when the save fails.
					CacheExpiry.ExpireSaveRelatedCache()

					' A change is logged only after a successful save that changed something.
					If hasChangeLog AndAlso item.Success AndAlso changeLogHelper.HasChanges Then
						' The record is read again by the returned key to get its current full
						' name for the log entry; edits pass 2 and inserts pass 1.
						cacheItem = RENNONOR.DataLayer.TaxReturn_USDividend.Get(item.ReturnValue, WebUID)
						RENNONOR.DataLayer.ChangeLog.Save(
							Nothing,
							If(isEdit, 2, 1),
							changeLogHelper.ChangeText,
							item.ReturnValue,
							GeneralHelpers.SafeRows(cacheItem.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
							ParentFKValue_Existing,
							TaxReturnFullName_Existing,
							Constants.Enums.DBChangeLogKey.TaxReturn_USDividend,
							WebUID,
							Nothing,
							Nothing
						)
					End If

					If conn IsNot Nothing Then
						conn.CloseConn()
					End If
					conn.Dispose()

				End Try

				' Failures caught above are returned as a finalised result, not thrown.
				Return item

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class

End Namespace
