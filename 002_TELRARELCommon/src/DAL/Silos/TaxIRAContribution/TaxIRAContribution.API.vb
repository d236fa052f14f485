' Gives cached reads, plus saves and deletes, for tax IRA contribution records, all through stored
' procedures. Get checks the caller against row security, then drops expired entries from the
' instance's shared cache list. It reuses the newest cached item with the same ID, or runs the
' read procedure, caps the rows and caches the result. Save and Delete run the same gate in order:
' a WebUID is required under row security, then user lookup, then the role full-access check, then
' the row-security check. They then capture old values for the change log, execute the procedure,
' expire related caches and write the log entry. Each method stamps the last activity time and
' hides the hourglass callback in an outer Finally.
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Silos

Namespace DAL.Silos.TaxIRAContribution
	''' <summary>
	''' Each instance holds its own credentials and its own cache list, so cached Get results are
	''' not shared between instances.
	''' </summary>
	Public Class API
		''' <summary>
		''' Used to open a new connection on every Get, Save and Delete call; connections are never
		''' kept between calls.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials
		Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub
		''' <summary>
		''' Holds earlier Get results. A BlockingCollection lets Get remove and re-add items to
		''' prune expired ones without an outside lock.
		''' </summary>
		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "TaxIRAContribution"
		''' <summary>
		''' Default property, so api(id) is True only when exactly one cached item has that
		''' CacheItemID; zero or duplicate matches give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property
		''' <summary>
		''' Returns either a cached item or a freshly queried one. Both paths go through ApplyLinq
		''' with WebUID, while failures return the finalised item directly.
		''' </summary>
		Public Function [Get](Optional TaxIRAContributionID As Integer? = Nothing,
			Optional WebUID As Integer? = Nothing) As CacheItem
			' The requested ID is stored on the item; its SQLParameters, copied into Parameters
			' and added to the command, come from this item.
			Dim item As New CacheItem(TaxIRAContributionID)
			With item
				.ProcName = "usp_GetTaxIRAContribution"
				.RootName = "TaxIRAContribution"
				.RootDisplayName = "TaxIRAContribution"
			End With
			' Stays Nothing when no WebUID is given, so Finalise then records no user name.
			Dim compositeUserName As String = Nothing
			RENNONOR.LastActivityDateTime = Date.Now
			Try
				' With row security on and no WebUID, the item is finalised with its last flag set
				' and returned before any cache lookup or query.
				If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
					'WebUID is required for row level security
					item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return item
				ElseIf WebUID.HasValue Then
					' A failed user lookup ends the call with that lookup's extended error
					' message; on success the first row supplies the composite user name.
					Dim dbUserResult As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not dbUserResult.Success Then
						item.Finalise(compositeUserName, Nothing, dbUserResult.ExtendedErrorMessage)
						Return item
					End If
					compositeUserName = dbUserResult.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
				End If
				' Count is read once, so each item present at the start is taken once; it is put
				' back only if it has not expired. Example: three items, one expired, leave two.
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next
				' Searching by descending expiry means the most recently cached match wins. Both
				' branches match on TaxIRAContributionID, and a match replaces the new item and
				' stops the search.
				For Each data As CacheItem In (From cached As CacheItem In CacheItemList Order By
									  cached.ExpiryDateTime Descending)
					If data.IsMaxRows Then
						If GeneralHelpers.ExactMatch(data.TaxIRAContributionID, TaxIRAContributionID) Then item = data : Exit For
					Else
						If GeneralHelpers.ExactMatch(data.TaxIRAContributionID, TaxIRAContributionID) Then item = data : Exit For
					End If
				Next
				' A cache hit already carries MasterData, so only a miss reaches the database.
				If item.MasterData Is Nothing Then
					' These ticks become the ID that CacheExists looks up.
					item.CacheItemID = Date.Now.Ticks
					' Timeout, cache lifetime and row cap all come from per-procedure settings in
					' the data layer.
					item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxIRAContribution)
					item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxIRAContribution)
					item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxIRAContribution)
					Dim conn As New Framework.Connection
					Dim cmd As SqlClient.SqlCommand
					Dim da As New SqlClient.SqlDataAdapter
					Dim dt As New DataTable
					' Passed to Finalise with the outcome, on success and on failure alike.
					Dim executionStart As Long = Date.Now.Ticks
					item.Parameters = item.SQLParameters
					Try
						' The hourglass is shown only on the database path, but the outer Finally
						' always hides it.
						RENNONOR.ShowDALHourGlass?.Invoke()
						' A failed open is raised as an exception carrying ConnectionError, so it
						' lands in the general-error catch below.
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
							_appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
						cmd = New SqlClient.SqlCommand With {
								.Connection = conn.Conn,
								.CommandType = CommandType.StoredProcedure,
								.CommandTimeout = item.QueryTimeout,
								.CommandText = item.ProcName
						}
						cmd.Parameters.AddRange(item.SQLParameters.ToArray())
						da.SelectCommand = cmd
						' BeginLoadData suspends notifications and constraint checks while Fill
						' loads rows; EndLoadData turns them back on.
						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()

						Dim rowCount = dt.Rows.Count
						' Example: MaxRows 500 and 620 returned rows set IsMaxRows and keep only
						' the first 500 rows.
						If rowCount > item.MaxRows Then
							item.IsMaxRows = True
							dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable
						End If
						item.MasterData = dt
						' The item is cached only after a successful fill, so failed queries are
						' never reused.
						CacheItemList.Add(item)
						item.Finalise(compositeUserName, executionStart)
					Catch sqlEx As SqlClient.SqlException
						' SqlException goes in the fifth argument and other exceptions in the
						' fourth, so Finalise can tell them apart.
						item.Finalise(compositeUserName, executionStart, , , sqlEx)
					Catch ex As Exception
						item.Finalise(compositeUserName, executionStart, , ex)
					Finally
						' Runs on success and on failure, closing the connection and releasing the
						' adapter.
						conn?.CloseConn()
						conn.Dispose()
						da.Dispose()
					End Try
					' A failed query returns here, skipping the max-rows callback and ApplyLinq.
					If Not item.Success Then Return item
				End If
				' Cached hits keep IsMaxRows, so the callback fires for them as well as for fresh
				' queries.
				If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)
				Return item.ApplyLinq(WebUID)
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function
		''' <summary>
		''' Inserts when TaxIRAContributionID is Nothing and updates otherwise. The saved ID comes
		''' back through an InputOutput parameter into ReturnValue, and failures are reported
		''' through the result instead of thrown.
		''' </summary>
		Public Function Save(TaxIRAContributionID As Integer?,
			TaxReturnID As Integer?,
			TSJTypeID As Integer?,
			IRATypeID As Integer?,
			ContributionAmt As Decimal?,
			WebUID As Integer?,
			Optional ClientID As Integer? = Nothing) As ProcResult
			Dim params As New List(Of SqlClient.SqlParameter)

			Dim compositeUserName As String = Nothing

			Dim isUpdate As Boolean = TaxIRAContributionID.HasValue
			' This is the global default; when a WebUID is given, the user's own setting replaces
			' it.
			Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

			RENNONOR.LastActivityDateTime = Date.Now
			Try
				' InputOutput lets the procedure write the new ID back, and it is read after
				' execution.
				params.Add(ParameterHelper.CreateParameter("TaxIRAContributionID",
				SqlDbType.Int, ParameterDirection.InputOutput, TaxIRAContributionID))
				params.Add(ParameterHelper.CreateParameter("TaxReturnID",
				SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
				params.Add(ParameterHelper.CreateParameter("TSJTypeID",
				SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
				params.Add(ParameterHelper.CreateParameter("IRATypeID",
				SqlDbType.Int, ParameterDirection.Input, IRATypeID))
				params.Add(ParameterHelper.CreateParameter("ContributionAmt",
				SqlDbType.Decimal, ParameterDirection.Input, ContributionAmt))
				params.Add(ParameterHelper.CreateParameter("WebUID",
				SqlDbType.Int, ParameterDirection.Input, WebUID))

				' Carries the procedure name and parameters, so Finalise can report what was run.
				Dim result As New ProcResult With {
				.ProcName = "usp_SaveTaxIRAContribution",
				.RootName = "TaxIRAContribution",
				.Parameters = params,
				.ProcType = ProcType.SAVE
			}
				' Same gate as Get: under row security a missing WebUID ends the call before any
				' database work.
				If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
					result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return result
				End If
				If WebUID.HasValue Then
					Dim dbUserResult As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not dbUserResult.Success Then
						result.Finalise(compositeUserName, Nothing, dbUserResult.ExtendedErrorMessage)
						Return result
					End If
					compositeUserName = dbUserResult.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
					' The per-user change-log flag overrides the global one read above.
					hasChangeLog = dbUserResult.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
					'role security editor
					dbUserResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbUserResult.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
					If Not dbUserResult.Success Then
						result.Finalise(compositeUserName, Nothing, dbUserResult.ExtendedErrorMessage)
						Return result
					ElseIf dbUserResult.Data.IsEmpty Then
						result.Finalise(compositeUserName, Nothing,
										"The current user does not have role security permission to edit this data")
						Return result
					End If
					'rowsecurity
					dbUserResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
					If Not dbUserResult.Success Then
						result.Finalise(compositeUserName, Nothing, dbUserResult.ExtendedErrorMessage)
						Return result
					ElseIf dbUserResult.Data.IsEmpty Then
						result.Finalise(compositeUserName, Nothing,
										"The current user does not have row security permission to edit this data")
						Return result
					End If
				End If
				' The hourglass is shown only after every permission check has passed.
				RENNONOR.ShowDALHourGlass?.Invoke()
				' isUpdate sets the helper's first flag; Delete builds it with a different flag
				' set.
				Dim changeLog As New ChangeLogHelper(isUpdate, False, False)

				Dim originalData As CacheItem = Nothing
				Dim parentTaxReturnID As Integer? = Nothing
				Dim parentTaxReturnFullName As String = Nothing
				Dim originaloldTaxIRAContributionID As Integer? = Nothing
				Dim oldTaxReturnID As Integer? = Nothing
				Dim oldTSJTypeID As Integer? = Nothing
				Dim oldIRATypeID As Integer? = Nothing
				Dim oldContributionAmt As Decimal? = Nothing
				If hasChangeLog Then
					' For updates, the current row is read through this data layer's Get before
					' saving; a cached copy may serve it. For inserts, every old value stays
					' Nothing.
					If isUpdate Then
						originalData = RENNONOR.DataLayer.TaxIRAContribution.Get(TaxIRAContributionID, WebUID)
						If Not originalData.Success Then
							result.Finalise(Nothing, Nothing, originalData.ExtendedErrorMessage)
							Return result
						End If
						' An update ID with no row leaves old values as Nothing, so each supplied
						' field counts as a change.
						If originalData.Data.IsNotEmpty Then
							originaloldTaxIRAContributionID = originalData.Data.Rows(0).Field(Of Integer?)(Fields.TAXIRACONTRIBUTIONID)
							oldTaxReturnID = originalData.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
							oldTSJTypeID = originalData.Data.Rows(0).Field(Of Integer?)(Fields.TSJTYPEID)
							oldIRATypeID = originalData.Data.Rows(0).Field(Of Integer?)(Fields.IRATYPEID)
							oldContributionAmt = originalData.Data.Rows(0).Field(Of Decimal?)(Fields.CONTRIBUTIONAMT)
						End If
					End If

					' For lookup fields, readable names are fetched for the new and old IDs.
					' SafeRows(0)? yields Nothing when a lookup returns no row.
					changeLog.Compare("TaxIRAContributionID", TaxIRAContributionID, originaloldTaxIRAContributionID)
					changeLog.Compare("TaxReturnID", TaxReturnID, oldTaxReturnID)
					changeLog.Compare("Taxpayer/Spouse/Joint", TSJTypeID, oldTSJTypeID,
						If(TSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing),
						If(oldTSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(oldTSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing))
					changeLog.Compare("IRAType", IRATypeID, oldIRATypeID,
						If(IRATypeID.HasValue, RENNONOR.DataLayer.IRAType.Get(IRATypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(IRAType.Fields.IRATYPENAME), Nothing),
						If(oldIRATypeID.HasValue, RENNONOR.DataLayer.IRAType.Get(oldIRATypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(IRAType.Fields.IRATYPENAME), Nothing))
					' The amount is compared as a raw value, with no lookup name.
					changeLog.Compare("Contribution Amount (USD)", ContributionAmt, oldContributionAmt)
				End If
				Dim conn As New Framework.Connection
				Dim executionStart As Long = Date.Now.Ticks

				Try
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
					_appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

					Dim cmd As New SqlClient.SqlCommand With {
					.Connection = conn.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxIRAContribution),
					.CommandText = result.ProcName
				}
					cmd.Parameters.AddRange(params.ToArray())

					' A DBNull output ID is turned into an exception, so a successful result
					' always carries an ID.
					cmd.ExecuteNonQuery()
					If cmd.Parameters("@TaxIRAContributionID").Value Is DBNull.Value Then
						Throw New Exception("No value was returned for TaxIRAContributionID")
					End If

					' Example: an insert passes Nothing, the procedure writes back 57, and
					' ReturnValue becomes 57.
					result.ReturnValue = DirectCast(cmd.Parameters("@TaxIRAContributionID").Value, Integer?)

					' Outside the web context, a cache-expiry record for this procedure is saved
					' through DBWebCacheExpiry.
					If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxIRAContribution)

					result.Finalise(compositeUserName, executionStart)
				Catch sqlEx As SqlClient.SqlException
					result.Finalise(compositeUserName, executionStart, , , sqlEx)
				Catch ex As Exception
					result.Finalise(compositeUserName, executionStart, , ex)
				Finally
					' Related caches expire in Finally, whether the save succeeded or failed.
					CacheExpiry.ExpireSaveRelatedCache()
					' The log entry is written only when logging is on, the save succeeded and a
					' field changed. The saved row is re-read to get its full name and parent tax
					' return.
					If hasChangeLog AndAlso result.Success AndAlso changeLog.HasChanges Then
						'change log insert
						Dim newData As CacheItem = RENNONOR.DataLayer.TaxIRAContribution.Get(result.ReturnValue, WebUID)

						parentTaxReturnID = newData.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)
						If parentTaxReturnID.HasValue Then parentTaxReturnFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(parentTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
						RENNONOR.DataLayer.ChangeLog.Save(Nothing,
					If(isUpdate, 2, 1),
					changeLog.ChangeText,
					result.ReturnValue,
					newData.Data.SafeRows(0)?.Field(Of String)(Fields.CONTRIBUTIONFULLNAME),
					parentTaxReturnID, parentTaxReturnFullName,
					Constants.Enums.DBChangeLogKey.TaxIRAContribution, WebUID, Nothing, Nothing)
					End If
					' The connection is closed and disposed on every path, after the change-log
					' write.
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
				End Try
				Return result
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function

		''' <summary>
		''' Deletes one record after the same permission gate as Save. When change logging is on,
		''' the record is read first so its values can still be logged after it is gone.
		''' </summary>
		Public Function Delete(TaxIRAContributionID As Integer?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult
			Dim originaloldTaxIRAContributionID As Integer? = Nothing
			Dim params As New List(Of SqlClient.SqlParameter)

			Dim compositeUserName As String = Nothing

			Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

			RENNONOR.LastActivityDateTime = Date.Now
			Try
				' The ID is input only here; Delete reads nothing back from the procedure.
				params.Add(ParameterHelper.CreateParameter("TaxIRAContributionID",
				SqlDbType.Int, ParameterDirection.Input, TaxIRAContributionID))
				params.Add(ParameterHelper.CreateParameter("WebUID",
				SqlDbType.Int, ParameterDirection.Input, WebUID))

				Dim result As New ProcResult With {
				.ProcName = "usp_DeleteTaxIRAContribution",
				.RootName = "TaxIRAContribution",
				.Parameters = params,
				.ProcType = ProcType.DELETE
			}
				If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
					result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return result
				End If
				If WebUID.HasValue Then
					Dim dbUserResult As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not dbUserResult.Success Then
						result.Finalise(compositeUserName, Nothing, dbUserResult.ExtendedErrorMessage)
						Return result
					End If
					compositeUserName = dbUserResult.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
					hasChangeLog = dbUserResult.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
					'role security editor
					dbUserResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbUserResult.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
					If Not dbUserResult.Success Then
						result.Finalise(compositeUserName, Nothing, dbUserResult.ExtendedErrorMessage)
						Return result
					ElseIf dbUserResult.Data.IsEmpty Then
						result.Finalise(compositeUserName, Nothing,
										"The current user does not have role security permission to edit this data")
						Return result
					End If
					'rowsecurity
					dbUserResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
					If Not dbUserResult.Success Then
						result.Finalise(compositeUserName, Nothing, dbUserResult.ExtendedErrorMessage)
						Return result
					ElseIf dbUserResult.Data.IsEmpty Then
						result.Finalise(compositeUserName, Nothing,
										"The current user does not have row security permission to edit this data")
						Return result
					End If
				End If

				RENNONOR.ShowDALHourGlass?.Invoke()
				' Built with only the second flag set, unlike Save's helper, which takes isUpdate
				' first.
				Dim changeLog As New ChangeLogHelper(False, True, False)

				Dim originalData As CacheItem = Nothing
				Dim parentTaxReturnID As Integer? = Nothing
				Dim parentTaxReturnFullName As String = Nothing
				If hasChangeLog Then
					' The row must be read before the delete runs, because it cannot be fetched
					' afterwards.
					originalData = RENNONOR.DataLayer.TaxIRAContribution.Get(TaxIRAContributionID, WebUID)
					If Not originalData.Success Then
						result.Finalise(Nothing, Nothing, originalData.ExtendedErrorMessage)
						Return result
					End If
					' The parent tax return and its full name are resolved now, while the row
					' still exists.
					parentTaxReturnID = originalData.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)
					If parentTaxReturnID.HasValue Then parentTaxReturnFullName = RENNONOR.DataLayer.TaxReturn_Simple.Get(parentTaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
					If originalData.Data.IsNotEmpty Then
						originaloldTaxIRAContributionID = originalData.Data.Rows(0).Field(Of Integer?)(Fields.TAXIRACONTRIBUTIONID)
						Dim oldTaxReturnID As Integer? = originalData.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
						Dim oldTSJTypeID As Integer? = originalData.Data.Rows(0).Field(Of Integer?)(Fields.TSJTYPEID)
						Dim oldIRATypeID As Integer? = originalData.Data.Rows(0).Field(Of Integer?)(Fields.IRATYPEID)
						Dim oldContributionAmt As Decimal? = originalData.Data.Rows(0).Field(Of Decimal?)(Fields.CONTRIBUTIONAMT)
						' Each field is compared from its old value to Nothing, so every non-null
						' old value appears in the log text.
						changeLog.Compare("TaxIRAContributionID", Nothing, originaloldTaxIRAContributionID)
						changeLog.Compare("TaxReturnID", Nothing, oldTaxReturnID)
						changeLog.Compare("Taxpayer/Spouse/Joint", Nothing, oldTSJTypeID, Nothing,
							If(oldTSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(oldTSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing))
						changeLog.Compare("IRAType", Nothing, oldIRATypeID, Nothing,
							If(oldIRATypeID.HasValue, RENNONOR.DataLayer.IRAType.Get(oldIRATypeID, WebUID).Data.SafeRows(0)?.Field(Of String)(IRAType.Fields.IRATYPENAME), Nothing))
						changeLog.Compare("Contribution Amount (USD)", Nothing, oldContributionAmt)
					End If
				End If

				Dim conn As New Framework.Connection
				Dim executionStart As Long = Date.Now.Ticks

				Try
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
					_appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

					Dim cmd As New SqlClient.SqlCommand With {
					.Connection = conn.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxIRAContribution),
					.CommandText = result.ProcName
				}
					cmd.Parameters.AddRange(params.ToArray())

					cmd.ExecuteNonQuery()

					If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxIRAContribution)

					' Log type D is written only when logging is on and the row existed before the
					' delete.
					If hasChangeLog AndAlso originalData.Data.IsNotEmpty Then
						RENNONOR.DataLayer.ChangeLog.Save(Nothing, Constants.Enums.ChangeLogType.D, changeLog.ChangeText, originaloldTaxIRAContributionID,
				   originalData.Data.Rows(0).Field(Of String)(Fields.CONTRIBUTIONFULLNAME),
					parentTaxReturnID, parentTaxReturnFullName, Constants.Enums.DBChangeLogKey.TaxIRAContribution, WebUID, Nothing, Nothing)
					End If

					result.Finalise(compositeUserName, executionStart)
				Catch sqlEx As SqlClient.SqlException
					result.Finalise(compositeUserName, executionStart, , , sqlEx)
				Catch ex As Exception
					result.Finalise(compositeUserName, executionStart, , ex)
				Finally
					' Delete-related caches expire in Finally, whether the delete succeeded or
					' failed.
					CacheExpiry.ExpireDeleteRelatedCache()
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
				End Try
				Return result
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function

	End Class
End Namespace
