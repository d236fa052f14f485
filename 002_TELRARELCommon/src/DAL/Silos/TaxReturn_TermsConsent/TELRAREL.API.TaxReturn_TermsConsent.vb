' Reads and saves one terms-consent record per TaxReturnID through stored procedures. Get serves
' results from an in-memory cache or loads them from the database. Save checks permissions, writes
' the record and records change-log text. Both methods stamp RENNONOR.LastActivityDateTime, honour
' RENNONOR.IsRowSecurity, and show and hide the hourglass callbacks around database work. Save
' calls Get through RENNONOR.DataLayer, once to read the stored values before writing and once to
' read the full name after, so Get's cache matching decides what the change log compares.
#Region "Imports"

Imports Microsoft.Data.SqlClient
Imports System.Runtime.CompilerServices

Imports RalnoRo.Reporting
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Extensions
Imports TELRAREL.Common.DAL.Silos

#End Region

Namespace DAL.Silos.TaxReturn_TermsConsent


Public Class API

	''' <summary>
	''' Set once by the constructor and used to open every connection in Get and Save.
	''' </summary>
	Private ReadOnly _appDbCredentials As AppDBCredentials

	Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

#Region "<indexer>"

	''' <summary>
	''' Cached results shared by every Get call on this instance. Get prunes expired entries at its
	''' start and appends each freshly loaded entry.
	''' </summary>
	Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

	Friend Property CacheName As String = "TaxReturn_TermsConsent"

	''' <summary>
	''' True only when exactly one cached entry has this CacheItemID, so no match and duplicate
	''' matches both give False. Get assigns IDs from Date.Now.Ticks.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

#End Region

#Region "Get"

	''' <summary>
	''' Returns a cached or freshly queried CacheItem, passed through ApplyLinq(WebUID). Omitting
	''' TaxReturnID builds the item with a Nothing key.
	''' </summary>
	Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

		Dim CacheItem As New CacheItem(TaxReturnID)
		CacheItem.ProcName = "usp_GetTaxReturn_TermsConsent"
		CacheItem.RootName = "TaxReturn_TermsConsent"
		CacheItem.RootDisplayName = "TDO"

		Dim CurrentCompositeUsername As String = Nothing

		RENNONOR.LastActivityDateTime = Date.Now

		Try

			' With row security on, a call without WebUID is finalised with the last flag True and
			' returned without any query.
			If RENNONOR.IsRowSecurity Then
				If WebUID.HasValue = False Then
					CacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return CacheItem
				End If
			End If

			If WebUID.HasValue Then
				' Resolves the caller's composite user name, which is used when finalising the
				' result. If the lookup fails, the call ends with the lookup's extended error
				' message.
				Dim res As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)
				If res.Success = False Then
					CacheItem.Finalise(CurrentCompositeUsername, Nothing, res.ExtendedErrorMessage)
					Return CacheItem
				Else
					CurrentCompositeUsername = res.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
				End If
			End If

			'Remove expired cache items
			For n = 1 To CacheItemList.Count
				' The loop count is fixed at the start, so each entry is taken once. An entry is
				' re-added only if its expiry is still later than now.
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
			Next


			' Entries expiring latest are tried first, so when several match, the newest one is
			' reused.
			For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

				' In both branches, an entry is reused only when ExactMatch returns True for the
				' requested TaxReturnID.
				If item.IsMaxRows Then

					'we need to match the key here, so we are rebuilding the cache if MaxRows is exceeded or cache has expired (above)
					If item.TaxReturnID.ExactMatch(TaxReturnID) = False Then

						'the cache was saved previous to this call, with no TaxReturnID primary key, but the current call wants a specific record (by TaxReturnID)

						Continue For

					Else

						'all good, use this cache item

						CacheItem = item
						Exit For

					End If

				Else

					If item.TaxReturnID.ExactMatch(TaxReturnID) Then
						'found a match

						CacheItem = item
						Exit For

					End If

				End If

			Next

			' MasterData still Nothing means no cached entry was chosen, so the query runs. All
			' limits come from the GET_SINGLE settings.
			If CacheItem.MasterData Is Nothing Then

				CacheItem.CacheItemID = Date.Now.Ticks
				CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(ProcTypeIDEnum.GET_SINGLE)
				CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(ProcTypeIDEnum.GET_SINGLE)
				CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(ProcTypeIDEnum.GET_SINGLE)

				Dim _Connection As New Connection
				Dim SQLComm As SqlCommand
				Dim SQLDA As New SqlDataAdapter
				Dim ds As New DataTable
				Dim Start As Long = Date.Now.Ticks

				CacheItem.Parameters = CacheItem.SQLParameters

				Try

					RENNONOR.ShowDALHourGlass?.Invoke()

					' A failed open becomes an exception carrying ConnectionError, so the general
					' Catch finalises the item as failed.
					If _Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
						Throw New Exception(_Connection.ConnectionError)
					End If

					SQLComm = New SqlCommand
					SQLComm.Connection = _Connection.Conn
					SQLComm.CommandType = CommandType.StoredProcedure
					SQLComm.CommandTimeout = CacheItem.QueryTimeout
					SQLComm.CommandText = CacheItem.ProcName
					SQLComm.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

					SQLDA.SelectCommand = SQLComm

					' BeginLoadData suspends notifications and constraint checks while Fill loads
					' the rows, and EndLoadData restores them.
					ds.BeginLoadData()
					SQLDA.Fill(ds)
					ds.EndLoadData()

					'here we take a string of rows exactly to the value of MaxRows (using AsEnumable.Take) 
					'this will give us the first page of MaxRows sorted by user column sort order

					Select Case ds.Rows.Count > CacheItem.MaxRows
						' Example: with MaxRows 500, a result of 620 rows sets IsMaxRows and keeps
						' the first 500. Exactly 500 rows are kept as they are. If MaxRows is 0
						' and rows exist, Take yields nothing and CopyToDataTable throws, which
						' the Catch turns into a failed result.
						Case True
							'selected more rows than configured by MaxRows parameter

							CacheItem.IsMaxRows = True
							ds = (From r In ds.AsEnumerable Take CacheItem.MaxRows).CopyToDataTable

					End Select

					' The entry is cached before Finalise, so later callers share this same
					' object.
					CacheItem.MasterData = ds

					'add our new cache item

					CacheItemList.Add(CacheItem)

					CacheItem.Finalise(CurrentCompositeUsername, Start)

				Catch SqlEx As SqlException

					CacheItem.Finalise(CurrentCompositeUsername, Start, Nothing, Nothing, SqlEx)

				Catch Ex As Exception

					CacheItem.Finalise(CurrentCompositeUsername, Start, Nothing, Ex)

				Finally


					' Runs on success and failure alike, so the connection and adapter are
					' released either way.
					If _Connection IsNot Nothing Then

						_Connection.CloseConn()

					End If

					_Connection.Dispose()
					SQLDA.Dispose()

				End Try

				' A failed item returns without ApplyLinq or the max-rows handler. It was not
				' cached, because the Add comes after Fill.
				If CacheItem.Success = False Then
					'we had an unrecoverable error (Sql Exception or the like) exit the function
					Return CacheItem
				End If

			End If

			' Runs for both reused and fresh truncated results, so the handler sees every capped
			' result.
			If CacheItem.IsMaxRows Then

				RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)

			End If

			Return CacheItem.ApplyLinq(WebUID)

		Finally

			' Hides the hourglass on every exit, including the early returns made before it was
			' shown.
			RENNONOR.HideDALHourGlass?.Invoke()

		End Try

	End Function

#End Region

#Region "Save"

	''' <summary>
	''' A TaxReturnID with a value means an update (IsSave). Without one, the procedure is expected
	''' to create the record and return the key through the InputOutput parameter. ClientID is used
	''' only for the row-security check.
	''' </summary>
	Public Function [Save](ByVal TaxReturnID As Integer?, TermsConsentYNAnswerID As Integer?, WebUID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult

		Dim _SQLParameters As New List(Of SqlParameter)
		Dim CurrentCompositeUsername As String = Nothing
		Dim IsSave = TaxReturnID.HasValue
		' This default from the shared flag is replaced by the user's HASCHANGELOG field whenever
		' WebUID is given.
		Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

		RENNONOR.LastActivityDateTime = Date.Now

		Try

			_SQLParameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
			_SQLParameters.Add(ParameterHelper.CreateParameter("TermsConsentYNAnswerID", SqlDbType.Int, ParameterDirection.Input, TermsConsentYNAnswerID))
			_SQLParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))


			Dim SaveResult As New ProcResult With {
				.ProcName = "usp_SaveTaxReturn_TermsConsent",
				.RootName = "TaxReturn_TermsConsent",
				.Parameters = _SQLParameters,
				.ProcType = ProcType.SAVE
			}

			If RENNONOR.IsRowSecurity Then
				If WebUID.HasValue = False Then
					SaveResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return SaveResult
				End If
			End If

			If WebUID.HasValue Then
				Dim res As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.[Get](WebUID)
				If res.Success = False Then
					SaveResult.Finalise(CurrentCompositeUsername, Nothing, res.ExtendedErrorMessage)
					Return SaveResult
				End If

				CurrentCompositeUsername = res.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
				HasChangeLog = res.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

				' Role check using the constant 561 and the user's role ID. An empty result
				' rejects the save before any write.
				res = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.[Get](561, res.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
				If res.Success = False Then
					SaveResult.Finalise(CurrentCompositeUsername, Nothing, res.ExtendedErrorMessage)
					Return SaveResult
				Else
					If res.Data.IsEmpty Then
						SaveResult.Finalise(CurrentCompositeUsername, Nothing, "The current user does not have role security permission to edit this data")
						Return SaveResult
					End If
				End If

				' Row-security check for ClientID and WebUID. An empty result rejects the save.
				res = RENNONOR.DataLayer.RowSecurity.[Get](ClientID, WebUID, True, False)

				If res.Success = False Then
					SaveResult.Finalise(CurrentCompositeUsername, Nothing, res.ExtendedErrorMessage)
					Return SaveResult
				Else
					If res.Data.IsEmpty Then
						SaveResult.Finalise(CurrentCompositeUsername, Nothing, "The current user does not have row security permission to edit this data")
						Return SaveResult
					End If
				End If

			End If

			RENNONOR.ShowDALHourGlass?.Invoke()

			Dim ChangeLogHelper As New ChangeLogHelper(IsSave, False, False)
			Dim CacheItem As CacheItem = Nothing
			Dim _TaxReturnID As Integer? = Nothing
			Dim _TermsConsentYNAnswerID As Integer? = Nothing

			' For updates, the current values are read through Get before writing. For inserts,
			' the old values stay Nothing.
			If HasChangeLog Then

				If IsSave Then

					'---------SAVE ONLY----------
					CacheItem = RENNONOR.DataLayer.TaxReturn_TermsConsent.[Get](TaxReturnID, WebUID)

					If CacheItem.Success = False Then

						SaveResult.Finalise(Nothing, Nothing, CacheItem.ExtendedErrorMessage)
						Return SaveResult

					Else

						If CacheItem.Data.IsNotEmpty Then
							_TaxReturnID = CacheItem.Data.Rows(0).Field(Of Integer?)(TaxReturn_TermsConsent.Fields.TAXRETURNID)
							_TermsConsentYNAnswerID = CacheItem.Data.Rows(0).Field(Of Integer?)(TaxReturn_TermsConsent.Fields.TERMSCONSENTYNANSWERID)
						End If

					End If

				End If

				ChangeLogHelper.Compare("TaxReturnID", TaxReturnID, _TaxReturnID, Nothing, Nothing, False)
				' Along with the IDs, passes display names looked up through YNAnswer.
				' SafeRows(0)?. gives Nothing when no answer row exists.
				ChangeLogHelper.Compare("Consent", TermsConsentYNAnswerID, _TermsConsentYNAnswerID, If(TermsConsentYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.[Get](False, TermsConsentYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(_TermsConsentYNAnswerID.HasValue, RENNONOR.DataLayer.YNAnswer.[Get](False, _TermsConsentYNAnswerID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)


			End If

			Dim _Connection As New Connection
			Dim start As Long = Date.Now.Ticks

			Try

				If _Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
					Throw New Exception(_Connection.ConnectionError)
				End If

				Dim _Command As New SqlCommand With {
					.Connection = _Connection.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(ProcTypeIDEnum.SAVE),
					.CommandText = SaveResult.ProcName
				}
				_Command.Parameters.AddRange(_SQLParameters.ToArray)
				_Command.ExecuteNonQuery()

				' A DBNull key after the write is turned into an exception, so the result fails
				' instead of returning an empty key.
				If _Command.Parameters("@TaxReturnID").Value Is DBNull.Value Then
					Throw New Exception("No value was returned for TaxReturnID")
				End If

				' Holds the new key for inserts or the existing one for updates, and is used below
				' to re-read the record.
				SaveResult.ReturnValue = _Command.Parameters("@TaxReturnID").Value

				'----expire cache dependencies of current datalayer----
				If RENNONOR.IsWeb = False Then
					' Outside web mode, records a cache expiry under the constant 19257.
					RENNONOR.DataLayer.DBWebCacheExpiry.[Save](19257)
				End If

				SaveResult.Finalise(CurrentCompositeUsername, start)

			Catch SqlEx As SqlException

				SaveResult.Finalise(CurrentCompositeUsername, start, Nothing, Nothing, SqlEx)

			Catch Ex As Exception

				SaveResult.Finalise(CurrentCompositeUsername, start, Nothing, Ex)

			Finally

				' Runs whether or not the write succeeded. The change log is written only after a
				' successful write that HasChanges reports.
				CacheExpiry.ExpireSaveRelatedCache()

				If HasChangeLog Then

					If SaveResult.Success = True Then

						If ChangeLogHelper.HasChanges Then

							CacheItem = RENNONOR.DataLayer.TaxReturn_TermsConsent.[Get](SaveResult.ReturnValue, WebUID)

							' Action 2 for updates and 1 for inserts. The full name comes from
							' re-reading the saved record through Get.
							RENNONOR.DataLayer.ChangeLog.[Save](Nothing, If(IsSave, 2, 1), ChangeLogHelper.ChangeText, SaveResult.ReturnValue, CacheItem.Data.SafeRows(0)?.Field(Of String)(TaxReturn_TermsConsent.Fields.TAXRETURNFULLNAME), Nothing, Nothing, 11161, WebUID)

						End If

					End If

				End If

				If _Connection IsNot Nothing Then
					_Connection.CloseConn()
				End If

				_Connection.Dispose()

			End Try

			' Failures from the write are reported through SaveResult.Success rather than thrown.
			Return SaveResult

		Finally

			' Also reached on the early permission returns made before the hourglass was shown.
			RENNONOR.HideDALHourGlass?.Invoke()

		End Try

	End Function


#End Region


End Class

End Namespace
