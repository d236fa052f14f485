' Loads TaxReturn_USRetirement rows through a stored procedure, caches them in memory, and saves
' changes back through a second procedure. Get first applies the row-security and user checks. It
' then drops expired entries from the shared CacheItemList and reuses a cached item whose
' TaxReturnID matches; otherwise it queries the database and adds the new item to that list. Every
' successful result passes through ApplyLinq, so the cache keeps the unfiltered table and each
' caller receives a per-user copy. Save checks the user, role and row security, can record before
' and after values in the change log, runs the save procedure, and expires related caches.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_USRetirement
	Public Class API

		Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

		''' <summary>
		''' BlockingCollection is thread-safe. Get uses it both as the lookup store and as the queue
		''' that it drains and refills when purging expired items.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "TaxReturn_USRetirement"
		''' <summary>
		''' Returns True only when exactly one cached item has the id, so both zero and duplicate
		''' ids give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1

			End Get

		End Property

		Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials

		End Sub

		Public Function [Get](Optional TaxReturnID As System.Nullable(Of Integer) = Nothing, Optional WebUID As System.Nullable(Of Integer) = Nothing) As CacheItem
			Dim result As CacheItem = New CacheItem(TaxReturnID)
			result.ProcName = "usp_GetTaxReturn_USRetirement"
			result.RootName = "TaxReturn_USRetirement"
			result.RootDisplayName = "TDO"

			Dim CompositeUsername As String = Nothing

			Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
			Try
				' With row security on, a call without a WebUID is finalised with its last flag
				' set to True and returns with no data, before any cache or database work.
				If Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
					result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return result

				End If

				If WebUID.HasValue Then
					Dim user = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not user.Success Then
						result.Finalise(CompositeUsername, Nothing, user.ExtendedErrorMessage, Nothing, Nothing, False)
						Return result
					Else
						' The first row of the user lookup is treated as the user's record. Its
						' composite username goes into every later Finalise call.
						CompositeUsername = user.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
					End If
				End If

				'Delete expired items from the cache
				For n = 1 To CacheItemList.Count
					' The loop count is fixed at the starting size, so each item is taken once and
					' re-added at the end only if still unexpired. For example, with 3 items of
					' which 1 has expired, there are 3 takes and 2 adds, leaving 2 items.
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next

				'Return any newer items
				For Each item As CacheItem In (From i In CacheItemList
					Order By i.ExpiryDateTime Descending)

					'Return any unexpired items that match and are of the max rows
					If item.IsMaxRows Then
						' Items are scanned in descending ExpiryDateTime order, so the first
						' ExactMatch on TaxReturnID, which is the latest-expiring one, becomes the
						' result.
						If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
							'Matching item found in the cache
							result = item
							Exit For
						Else
							Continue For
						End If
					End If

					'Return any unexpired items that match
					If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
						'Matching item found in the cache
						result = item
						Exit For
					End If
				Next

				' The item created at the start has no MasterData. It still has none here only
				' when no cached item matched, so only then is the database queried.
				If result.MasterData Is Nothing Then
					' The current time in ticks becomes the CacheItemID that CacheExists looks up.
					result.CacheItemID = DateTime.Now.Ticks
					result.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_USRetirement)
					result.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_USRetirement)
					result.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_USRetirement)

					Dim conn = New DAL.Framework.Connection
					Dim command As SqlClient.SqlCommand
					Dim sda As New SqlClient.SqlDataAdapter
					Dim dt As New DataTable
					Dim exceptionTicks As Long = DateTime.Now.Ticks

					result.Parameters = result.SQLParameters
					Try
						Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
						command = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
						' SQLParameters builds a new list on each read, so the command receives a
						' different list from the one stored in result.Parameters.
						command.Parameters.AddRange(result.SQLParameters.ToArray)
						sda.SelectCommand = command

						dt.BeginLoadData()
						sda.Fill(dt)
						dt.EndLoadData()

						Dim RowCount As Integer = dt.Rows.Count
						' When more rows arrive than MaxRows, only the first MaxRows are kept and
						' IsMaxRows is set. For example, with MaxRows 500, a result of 620 rows is
						' cut to 500. If MaxRows has no value, the comparison yields Nothing,
						' which If treats as False, so no rows are cut.
						If RowCount > result.MaxRows Then
							result.IsMaxRows = True
							dt = dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable

						End If

						result.MasterData = dt
						' The item goes into the cache before Finalise and before filtering, so
						' later calls by any user can reuse this unfiltered table.
						CacheItemList.Add(result)

						result.Finalise(CompositeUsername, exceptionTicks, Nothing, Nothing, Nothing, False)

					Catch sex As SqlClient.SqlException
						' SQL errors and other exceptions are passed in different Finalise
						' argument positions. exceptionTicks was taken before the connection was
						' opened.
						result.Finalise(CompositeUsername, exceptionTicks, Nothing, Nothing, sex, False)

					Catch ex As Exception
						result.Finalise(CompositeUsername, exceptionTicks, Nothing, ex, Nothing, False)

					Finally
						If conn IsNot Nothing Then conn.CloseConn()
						conn.Dispose()
						sda.Dispose()

					End Try
					' A failed load is returned as it is, without ApplyLinq or the max-rows
					' handler.
					If Not result.Success Then
						Return result
					End If
				End If

				' This optional callback runs for both cached and fresh items that were cut to
				' MaxRows.
				If result.IsMaxRows Then Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)

				Return result.ApplyLinq(WebUID)

			Finally
				' This runs on every exit path, including the early returns that happen before the
				' hourglass was shown.
				Helpers.RENNONOR.HideDALHourGlass?.Invoke()

			End Try

		End Function

		''' <summary>
		''' A TaxReturnID of Nothing means add mode. The saved ID comes back in ReturnValue through
		''' the InputOutput parameter. Failures are reported through Finalise on the returned
		''' ProcResult instead of being thrown.
		''' </summary>
		Public Function Save(TaxReturnID As System.Nullable(Of Integer), USRetirementYNAnswerID As System.Nullable(Of Integer), WebUID As System.Nullable(Of Integer), Optional ClientID As System.Nullable(Of Integer) = Nothing) As DAL.Framework.ProcResult
			Dim params As New List(Of SqlClient.SqlParameter)
			Dim CompositeUsername As String = Nothing
			Dim isAddMode As Boolean = Not TaxReturnID.HasValue
			' This global default applies when there is no WebUID. When a user is found, it is
			' replaced by that user's HASCHANGELOG value.
			Dim haschangelog As Boolean = Helpers.RENNONOR.HasChangeLog

			Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
			Try
				params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
				params.Add(DAL.Helpers.ParameterHelper.CreateParameter("USRetirementYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USRetirementYNAnswerID))
				params.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

				Dim result As New DAL.Framework.ProcResult With {.ProcName = "usp_SaveTaxReturn_USRetirement", .RootName = "TaxReturn_USRetirement", .Parameters = params, .ProcType = DAL.Constants.Enums.ProcType.SAVE}
				If Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
					result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return result

				End If

				If WebUID.HasValue Then
					Dim user = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not user.Success Then
						result.Finalise(CompositeUsername, Nothing, user.ExtendedErrorMessage, Nothing, Nothing, False)
						Return result
					Else
						CompositeUsername = user.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
						haschangelog = user.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

					End If

					' Role security is looked up with the fixed value 561 and the user's role ID.
					' A failed call, or an empty result, stops the save with an error message.
					Dim roleSecurityResult = Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, user.Data.Rows(0).Field(Of Integer)(DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))
					If Not roleSecurityResult.Success Then
						result.Finalise(CompositeUsername, Nothing, roleSecurityResult.ExtendedErrorMessage, Nothing, Nothing, False)
						Return result
					End If
					If GeneralHelpers.IsEmpty(roleSecurityResult.Data) Then
						result.Finalise(CompositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
						Return result
					End If

					' Row security is checked for the given ClientID and user. An empty result
					' means the user may not edit this data.
					Dim rowSecurityResult = Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
					If Not rowSecurityResult.Success Then
						result.Finalise(CompositeUsername, Nothing, rowSecurityResult.ExtendedErrorMessage, Nothing, Nothing, False)
						Return result
					End If
					If GeneralHelpers.IsEmpty(rowSecurityResult.Data) Then
						result.Finalise(CompositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
						Return result
					End If

				End If

				Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
				Dim change = New DAL.Helpers.ChangeLogHelper(Not isAddMode, False, False)

				Dim tableResult As CacheItem = Nothing
				Dim rowBefore As DataRow = Nothing
				Dim ClientID_WinScreenID As System.Nullable(Of Integer) = Nothing
				Dim ClientID_Description As String = Nothing
				Dim TaxReturnID_before As System.Nullable(Of Integer) = Nothing
				Dim USRetirementYNAnswerID_before As System.Nullable(Of Integer) = Nothing

				If haschangelog Then
					If isAddMode = False Then
						' In edit mode, the before values are read through this API's own Get, so
						' they may come from the cache. If no row comes back, both before values
						' stay Nothing.
						tableResult = Helpers.RENNONOR.DataLayer.TaxReturn_USRetirement.Get(TaxReturnID, WebUID)
						If Not tableResult.Success Then
							result.Finalise(Nothing, Nothing, tableResult.ExtendedErrorMessage, Nothing, Nothing, False)
							Return result
						Else
							If GeneralHelpers.IsNotEmpty(tableResult.Data) Then
								rowBefore = tableResult.Data.Rows(0)
								TaxReturnID_before = rowBefore.Field(Of System.Nullable(Of Integer))(Silos.TaxReturn_USRetirement.Fields.TAXRETURNID)
								USRetirementYNAnswerID_before = rowBefore.Field(Of System.Nullable(Of Integer))(Silos.TaxReturn_USRetirement.Fields.USRETIREMENTYNANSWERID)

							End If

						End If

					End If

					change.Compare(Of System.Nullable(Of Integer))("TaxReturnID", TaxReturnID, TaxReturnID_before, Nothing, Nothing, False)
					' Besides comparing the IDs, this looks up the display name of each answer ID
					' through YNAnswer. SafeRows with ?. yields Nothing when no answer row is
					' found.
					change.Compare(Of System.Nullable(Of Integer))("US Retirement or Social Security Income?", USRetirementYNAnswerID, USRetirementYNAnswerID_before, If(USRetirementYNAnswerID.HasValue, GeneralHelpers.SafeRows(Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, USRetirementYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), If(USRetirementYNAnswerID_before.HasValue, GeneralHelpers.SafeRows(Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, USRetirementYNAnswerID_before, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), Nothing), False)

				End If

				Dim conn = New DAL.Framework.Connection
				Dim command As SqlClient.SqlCommand
				Dim exceptionTicks As Long = DateTime.Now.Ticks

				Try
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
					command = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_USRetirement), .CommandText = result.ProcName}
					command.Parameters.AddRange(params.ToArray)

					command.ExecuteNonQuery()

					' A DBNull output ID is raised as an Exception, so it ends up in the general
					' catch branch and the save is reported as failed.
					If command.Parameters("@TaxReturnID").Value Is DBNull.Value Then
						Throw New Exception("No value was returned for TaxReturnID")
					Else
						result.ReturnValue = command.Parameters("@TaxReturnID").Value
					End If

					' Outside the web host, a cache-expiry record for this procedure is saved
					' through DBWebCacheExpiry.
					If Not Helpers.RENNONOR.IsWeb Then Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_USRetirement)

					result.Finalise(CompositeUsername, exceptionTicks, Nothing, Nothing, Nothing, False)

				Catch sex As SqlClient.SqlException
					result.Finalise(CompositeUsername, exceptionTicks, Nothing, Nothing, sex, False)

				Catch ex As Exception
					result.Finalise(CompositeUsername, exceptionTicks, Nothing, ex, Nothing, False)

				Finally
					' Related caches are expired whether or not the save succeeded. The change log
					' is written only when the save succeeded and the compare found changes. It
					' passes 1 in add mode and 2 otherwise, and reads the saved row again to get
					' its TAXRETURNFULLNAME.
					CacheExpiry.ExpireSaveRelatedCache()
					If haschangelog Then
						If result.Success AndAlso change.HasChanges Then
							Dim rowAfterResult = Helpers.RENNONOR.DataLayer.TaxReturn_USRetirement.Get(result.ReturnValue, WebUID)
							Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isAddMode, 1, 2), change.ChangeText, result.ReturnValue, GeneralHelpers.SafeRows(rowAfterResult.Data, 0)?.Field(Of String)(Silos.TaxReturn_USRetirement.Fields.TAXRETURNFULLNAME), ClientID_WinScreenID, ClientID_Description, Constants.Enums.WinScreens.TaxReturnYN, WebUID, Nothing, Nothing)
						End If
					End If
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
				End Try
				Return result

			Finally
				' This hides the hourglass on every exit path, including the permission-check
				' returns that happen before it is shown.
				Helpers.RENNONOR.HideDALHourGlass?.Invoke()

			End Try

		End Function

	End Class

End Namespace
