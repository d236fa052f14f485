' Reads and saves tax-return HSA distribution records through stored procedures, keeping read
' results in an in-memory cache keyed by TaxReturnID. Get checks the user, drops expired cache
' entries, reuses a matching entry or runs the read procedure, and trims oversized results to
' MaxRows before passing the item through ApplyLinq. Save runs the same user lookup plus role and
' row permission checks. When enabled, it gathers old versus new values for a change log, then
' runs the save procedure and reads back the TaxReturnID. Both methods hide the hourglass in a
' Finally on every exit.
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Cache
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos

Namespace DAL.Silos.TaxReturn_HSADistribution

	Public Class API

		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

		''' <summary>
		''' The collection is unordered and items are taken and re-added during the expiry sweep,
		''' which is why Get sorts by expiry before matching.
		''' </summary>
		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "TaxReturn_HSADistribution"

		Default ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one cached item has this ID; zero matches or duplicates
				' both give False.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property
		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](Optional TaxReturnID As Integer? = Nothing,
							   Optional WebUID As Integer? = Nothing) As CacheItem

			Dim ciReturn As CacheItem = New CacheItem(TaxReturnID)
			ciReturn.ProcName = "usp_GetTaxReturn_HSADistribution"
			ciReturn.RootName = "TaxReturn_HSADistribution"
			ciReturn.RootDisplayName = "TDO"
			Dim strCompositeUserName As String = Nothing

			RENNONOR.LastActivityDateTime = DateTime.Now
			Try
				' With row security on, a read without a WebUID returns a finalised item with no
				' data and makes no database call.
				If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
					ciReturn.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return ciReturn
				End If

				If WebUID.HasValue Then
					' Resolves the user's composite name, which is passed to Finalise. A failed
					' lookup ends the call with that error, and a successful one is expected to
					' hold at least one row.
					Dim ci As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not ci.Success Then
						ciReturn.Finalise(strCompositeUserName, Nothing, ci.ExtendedErrorMessage, Nothing, Nothing, False)
						Return ciReturn
					End If
					strCompositeUserName = ci.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
				End If

				' Each pass takes one item and re-adds it only if its expiry is still in the
				' future. The count is fixed at loop start, so after Count passes every entry
				' present at the start has been checked once.
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next

				' CacheItemList is an unsorted list - need to get the most recently created cache, so order by descending date
				For Each item As CacheItem In (From cachedItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending)
					' Both branches match on an exact TaxReturnID, so the latest-expiring live
					' entry for the key is reused whether or not it was truncated.
					If item.IsMaxRows Then
						If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
							ciReturn = item
							Exit For
						End If
					Else
						If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
							ciReturn = item
							Exit For
						End If
					End If
				Next

				' A cache miss leaves MasterData unset, so this procedure's timeout, cache expiry
				' and row limit are loaded and the query runs.
				If ciReturn.MasterData Is Nothing Then
					' The current time in ticks becomes the ID that CacheExists looks up.
					ciReturn.CacheItemID = DateTime.Now.Ticks
					ciReturn.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_HSADistribution)
					ciReturn.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_HSADistribution)
					ciReturn.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_HSADistribution)

					Dim oConn As New Connection
					Dim scSelect As SqlClient.SqlCommand
					Dim daSelect As New SqlClient.SqlDataAdapter

					Dim dt As New DataTable

					Dim lngStartTicks As Long = DateTime.Now.Ticks
					ciReturn.Parameters = ciReturn.SQLParameters
					Try
						RENNONOR.ShowDALHourGlass?.Invoke()

						If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(oConn.ConnectionError)

						scSelect = New SqlClient.SqlCommand
						With scSelect
							.Connection = oConn.Conn
							.CommandType = CommandType.StoredProcedure
							.CommandTimeout = ciReturn.QueryTimeout
							.CommandText = ciReturn.ProcName
							.Parameters.AddRange(ciReturn.SQLParameters.ToArray)
						End With

						daSelect.SelectCommand = scSelect
						dt.BeginLoadData()
						daSelect.Fill(dt)
						dt.EndLoadData()

						' For example, with MaxRows 1000 and 1200 rows returned, IsMaxRows is set
						' and only the first 1000 rows are kept and cached.
						If dt.Rows.Count > ciReturn.MaxRows Then
							ciReturn.IsMaxRows = True
							dt = dt.AsEnumerable.Take(ciReturn.MaxRows).CopyToDataTable
						End If

						ciReturn.MasterData = dt
						' Cached before Finalise, so later calls with the same TaxReturnID reuse
						' it until ExpiryDateTime passes. A query that throws skips this line and
						' is not cached.
						CacheItemList.Add(ciReturn)
						ciReturn.Finalise(strCompositeUserName, lngStartTicks, Nothing, Nothing, Nothing, False)

					Catch ex As SqlClient.SqlException
						' SQL errors and other exceptions go into different Finalise arguments.
						' Success is then false, and the item returns early without ApplyLinq.
						ciReturn.Finalise(strCompositeUserName, lngStartTicks, Nothing, Nothing, ex, False)
					Catch ex As Exception
						ciReturn.Finalise(strCompositeUserName, lngStartTicks, Nothing, ex, Nothing, False)
					Finally
						' The connection and adapter are released whether the query succeeded or
						' failed.
						If oConn IsNot Nothing Then oConn.CloseConn()
						oConn.Dispose()
						daSelect.Dispose()
					End Try
					If Not ciReturn.Success Then
						Return ciReturn
					End If
				End If

				' handle the query ran to maxrows
				If ciReturn.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ciReturn)

				' Cache hits and fresh results both leave through ApplyLinq with the caller's
				' WebUID.
				Return ciReturn.ApplyLinq(WebUID)

			Finally
				' Runs on every exit, including the early returns, so the hourglass is hidden even
				' when it was never shown.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function


		Public Function Save(TaxReturnID As Integer?,
							 HSADistributionYNAnswerID As Integer?,
							 HSADistributionExpenseAmt As Decimal?,
							 WebUID As Integer?,
							 Optional ClientID As Integer? = Nothing) As ProcResult


			Dim pcReturn As ProcResult
			Dim listParameters As New List(Of SqlClient.SqlParameter)
			Dim strCompositeUserName As String = Nothing
			' True when a TaxReturnID is passed in. It decides whether stored values are loaded
			' for comparison, and feeds ChangeLogHelper and the change-log action.
			Dim blnIsNewRecord As Boolean = TaxReturnID.HasValue
			' Default flag; when a WebUID is given, it is replaced by that user's own HASCHANGELOG
			' setting.
			Dim blnHasChangeLog As Boolean = RENNONOR.HasChangeLog
			RENNONOR.LastActivityDateTime = DateTime.Now
			Try

				' InputOutput so the procedure can hand back the record's ID, which is read after
				' execution.
				listParameters.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
				listParameters.Add(Helpers.ParameterHelper.CreateParameter("HSADistributionYNAnswerID", SqlDbType.Int, ParameterDirection.Input, HSADistributionYNAnswerID))
				listParameters.Add(Helpers.ParameterHelper.CreateParameter("HSADistributionExpenseAmt", SqlDbType.Decimal, ParameterDirection.Input, HSADistributionExpenseAmt))
				listParameters.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

				pcReturn = New ProcResult With {
					.ProcName = "usp_SaveTaxReturn_HSADistribution",
					.RootName = "TaxReturn_HSADistribution",
					.Parameters = listParameters,
					.ProcType = Constants.Enums.ProcType.SAVE
				}
				' The same row-security gate as Get: without a WebUID, the result is finalised and
				' nothing is saved.
				If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
					pcReturn.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return pcReturn
				End If


				If WebUID.HasValue Then
					Dim ci As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not ci.Success Then
						pcReturn.Finalise(strCompositeUserName, Nothing, ci.ExtendedErrorMessage, Nothing, Nothing, False)
						Return pcReturn
					End If
					strCompositeUserName = ci.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
					blnHasChangeLog = ci.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

					' Role check for the fixed key passed here. An empty result stops the save
					' with a role-permission message.
					Dim ci2 As Framework.CacheItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, ci.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
					If Not ci2.Success Then
						pcReturn.Finalise(strCompositeUserName, Nothing, ci2.ExtendedErrorMessage, Nothing, Nothing, False)
						Return pcReturn
					End If
					If GeneralHelpers.IsEmpty(ci2.Data) Then
						pcReturn.Finalise(strCompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
						Return pcReturn
					End If

					' Row check against the given ClientID; an empty result blocks the save with a
					' row-permission message.
					Dim ci3 As Framework.CacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
					If Not ci3.Success Then
						pcReturn.Finalise(strCompositeUserName, Nothing, ci3.ExtendedErrorMessage, Nothing, Nothing, False)
						Return pcReturn
					End If
					If GeneralHelpers.IsEmpty(ci3.Data) Then
						pcReturn.Finalise(strCompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
						Return pcReturn
					End If

				End If

				RENNONOR.ShowDALHourGlass?.Invoke()

				Dim clh As New ChangeLogHelper(blnIsNewRecord, False, False)
				Dim ciExist As CacheItem = Nothing
				Dim lngTaxYear As Integer? = Nothing
				Dim strTaxReturnTypeName As String = Nothing
				Dim lngTaxReturnID As Integer? = Nothing
				Dim lngHSADistributionYNAnswerID As Integer? = Nothing
				Dim decHSADistributionExpenseAmt As Decimal? = Nothing

				' Stored values are read through Get before saving so each field can be compared
				' with its new value. If no row exists, the old values stay Nothing.
				If blnHasChangeLog Then
					If blnIsNewRecord Then
						ciExist = RENNONOR.DataLayer.TaxReturn_HSADistribution.Get(TaxReturnID, WebUID)
						If Not ciExist.Success Then
							pcReturn.Finalise(Nothing, Nothing, ciExist.ExtendedErrorMessage, Nothing, Nothing, False)
							Return pcReturn
						End If
						If GeneralHelpers.IsNotEmpty(ciExist.Data) Then
							lngTaxReturnID = ciExist.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
							lngHSADistributionYNAnswerID = ciExist.Data.Rows(0).Field(Of Integer?)(Fields.HSADISTRIBUTIONYNANSWERID)
							decHSADistributionExpenseAmt = ciExist.Data.Rows(0).Field(Of Decimal?)(Fields.HSADISTRIBUTIONEXPENSEAMT)
						End If
					End If

					clh.Compare("TaxReturnID", TaxReturnID, lngTaxReturnID, Nothing, Nothing, False)
					' The yes/no answer is compared by ID but described by its name, which is
					' looked up separately for the new ID and the old one when each is present.
					clh.Compare("Received distribution from HSA?", HSADistributionYNAnswerID, lngHSADistributionYNAnswerID, If(HSADistributionYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, HSADistributionYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(lngHSADistributionYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.Get(False, lngHSADistributionYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)
					clh.Compare("Expenses paid in USD", HSADistributionExpenseAmt, decHSADistributionExpenseAmt, Nothing, Nothing, False)

				End If


				Dim oConn As New Connection
				Dim scSave As SqlClient.SqlCommand
				Dim lngStartTicks As Long = DateTime.Now.Ticks
				Try
					If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(oConn.ConnectionError)

					scSave = New SqlClient.SqlCommand
					With scSave
						.Connection = oConn.Conn
						.CommandType = CommandType.StoredProcedure
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_HSADistribution)
						.CommandText = pcReturn.ProcName
						.Parameters.AddRange(listParameters.ToArray)
					End With

					' After execution the output parameter holds the saved ID; DBNull is turned
					' into an exception and so a failed result.
					scSave.ExecuteNonQuery()
					If scSave.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
					pcReturn.ReturnValue = scSave.Parameters("@TaxReturnID").Value

					' Outside the web app, this records through DBWebCacheExpiry that this
					' procedure changed data.
					If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_HSADistribution)

					pcReturn.Finalise(strCompositeUserName, lngStartTicks, Nothing, Nothing, Nothing, False)

				Catch ex As SqlClient.SqlException
					pcReturn.Finalise(strCompositeUserName, lngStartTicks, Nothing, Nothing, ex, False)
				Catch ex As Exception
					pcReturn.Finalise(strCompositeUserName, lngStartTicks, Nothing, ex, Nothing, False)
				Finally
					' Related caches are expired in Finally, so this happens whether or not the
					' save succeeded.
					CacheExpiry.ExpireSaveRelatedCache()
					' A log entry is written only for a successful save with at least one changed
					' field. The record is read again by its returned ID to supply the full name
					' for the entry.
					If blnHasChangeLog AndAlso pcReturn.Success AndAlso clh.HasChanges Then
						Dim ciNew As CacheItem = RENNONOR.DataLayer.TaxReturn_HSADistribution.Get(pcReturn.ReturnValue, WebUID)
						RENNONOR.DataLayer.ChangeLog.Save(Nothing,
													  If(blnIsNewRecord, Enums.RecordAction.Edit, Enums.RecordAction.Create),
													  clh.ChangeText,
													  pcReturn.ReturnValue,
													  ciNew.Data.SafeRows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
													  lngTaxYear,
													  strTaxReturnTypeName,
													  Constants.Enums.DBChangeLogKey.TaxReturn_HSADistribution,
													  WebUID,
													  Nothing,
													  Nothing)
					End If
					If oConn IsNot Nothing Then oConn.CloseConn()
					oConn.Dispose()
				End Try

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

			Return pcReturn

		End Function
	End Class

End Namespace
